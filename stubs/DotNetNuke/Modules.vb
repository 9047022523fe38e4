' Stand-in for the DotNetNuke portal host: the modules placed on the portal's pages, their stored
' settings in the portal data file, and the base classes of a module's controls.
Imports System.Web.UI
Imports System.Xml

Namespace Entities.Modules

    ''' <summary>
    ''' A module placed on a page, with its controls and its stored settings.
    ''' </summary>
    Public Class ModuleInfo
        Public ModuleID As Integer
        Public TabModuleID As Integer
        Public TabID As Integer
        Public ModuleTitle As String
        ''' <summary>The module's view control (.ascx), relative to the site; empty for a module that shows only its title.</summary>
        Public ControlSrc As String
        ''' <summary>The module's settings control (.ascx), relative to the site.</summary>
        Public SettingsSrc As String
        Public Settings As New Hashtable
    End Class

    ''' <summary>
    ''' Reads the modules on a page and stores their settings in the portal data file.
    ''' </summary>
    Public Class ModuleController

        Public Function GetPortalTabModules(ByVal portalId As Integer, ByVal tabId As Integer) As ArrayList
            Dim colModules As New ArrayList
            For Each objModule As ModuleInfo In Entities.Portals.PortalSettings.Current().Modules
                If objModule.TabID = tabId Then colModules.Add(objModule)
            Next
            Return colModules
        End Function

        ''' <summary>
        ''' Stores one setting of the module in the data file, where Settings reads it on the next request.
        ''' </summary>
        Public Sub UpdateTabModuleSetting(ByVal tabModuleId As Integer, ByVal settingName As String, ByVal settingValue As String)
            Dim xmlPortal As New XmlDocument
            xmlPortal.Load(Entities.Portals.PortalSettings.DataFile())
            Dim xmlModule As XmlElement = CType(xmlPortal.SelectSingleNode("//module[@id = '" & tabModuleId & "']"), XmlElement)
            Dim xmlSetting As XmlElement = Nothing
            For Each xmlNode As XmlElement In xmlModule.SelectNodes("setting")
                If xmlNode.GetAttribute("name") = settingName Then xmlSetting = xmlNode
            Next
            If xmlSetting Is Nothing Then
                xmlSetting = xmlPortal.CreateElement("setting")
                xmlSetting.SetAttribute("name", settingName)
                xmlModule.AppendChild(xmlSetting)
            End If
            xmlSetting.SetAttribute("value", settingValue)
            xmlPortal.Save(Entities.Portals.PortalSettings.DataFile())
        End Sub
    End Class

    ''' <summary>
    ''' The base of a module's view control. The host page hands it its module in ModuleConfiguration.
    ''' </summary>
    Public Class PortalModuleBase
        Inherits UserControl

        Public ModuleConfiguration As ModuleInfo

        ''' <summary>The module's stored settings.</summary>
        Public ReadOnly Property Settings() As Hashtable
            Get
                Return ModuleConfiguration.Settings
            End Get
        End Property

        Public ReadOnly Property PortalSettings() As Entities.Portals.PortalSettings
            Get
                Return Entities.Portals.PortalSettings.Current()
            End Get
        End Property

        Public ReadOnly Property PortalId() As Integer
            Get
                Return PortalSettings.PortalId
            End Get
        End Property

        Public ReadOnly Property TabModuleId() As Integer
            Get
                Return ModuleConfiguration.TabModuleID
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The base of a module's settings control: the host page calls LoadSettings on the first
    ''' request and UpdateSettings when Update is clicked.
    ''' </summary>
    Public MustInherit Class ModuleSettingsBase
        Inherits PortalModuleBase

        ''' <summary>The module's stored settings, the same store as Settings.</summary>
        Public ReadOnly Property TabModuleSettings() As Hashtable
            Get
                Return Settings
            End Get
        End Property

        Public MustOverride Sub LoadSettings()

        Public MustOverride Sub UpdateSettings()
    End Class

End Namespace
