' Stand-in for the DotNetNuke portal host: the portal of the current request, read from the
' portal data file. That XML file holds the portal's pages as nested <tab> elements, the modules
' on each page with their stored settings, and the signed-in visitor's roles, which stand in for
' sign-in. PORTAL_DATA sets its path; without it the site's App_Data/Portal.xml is used.
Imports System.Web
Imports System.Web.Hosting
Imports System.Xml
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Tabs

Namespace Entities.Portals

    ''' <summary>
    ''' The portal as the data file holds it, read once for each request.
    ''' </summary>
    Public Class PortalSettings
        Public PortalId As Integer
        ''' <summary>All pages of the portal (TabInfo), in tree order.</summary>
        Public DesktopTabs As New ArrayList
        ''' <summary>All modules of the portal (ModuleInfo), in the order of their pages.</summary>
        Public Modules As New ArrayList
        ''' <summary>The page of this request (?tabid=N), else the portal's first page.</summary>
        Public ActiveTabId As Integer
        ''' <summary>The signed-in visitor's roles; Nothing when nobody is signed in.</summary>
        Public UserRoles As String()

        Public Shared Function DataFile() As String
            Dim strPath As String = Environment.GetEnvironmentVariable("PORTAL_DATA")
            If String.IsNullOrEmpty(strPath) Then strPath = HostingEnvironment.MapPath("~/App_Data/Portal.xml")
            Return strPath
        End Function

        ''' <summary>
        ''' The portal of the current request; the data file is read on the first call of each request.
        ''' </summary>
        Public Shared Function Current() As PortalSettings
            Dim colItems As IDictionary = HttpContext.Current.Items
            If colItems("PortalSettings") Is Nothing Then colItems("PortalSettings") = Load()
            Return CType(colItems("PortalSettings"), PortalSettings)
        End Function

        Private Shared Function Load() As PortalSettings
            Dim objPortal As New PortalSettings
            Dim xmlPortal As New XmlDocument
            xmlPortal.Load(DataFile())
            Dim xmlRoot As XmlElement = xmlPortal.DocumentElement
            objPortal.PortalId = CInt(Attribute(xmlRoot, "id", "0"))
            If xmlRoot("user") IsNot Nothing Then objPortal.UserRoles = xmlRoot("user").GetAttribute("roles").Split(";"c)

            For Each xmlTab As XmlElement In xmlRoot.SelectNodes("//tab")
                Dim xmlParent As XmlElement = CType(xmlTab.ParentNode, XmlElement)
                Dim objTab As New TabInfo
                objTab.TabID = CInt(xmlTab.GetAttribute("id"))
                objTab.TabName = xmlTab.GetAttribute("name")
                objTab.ParentId = If(xmlParent.Name = "tab", CInt(xmlParent.GetAttribute("id")), -1)
                objTab.Level = xmlTab.SelectNodes("ancestor::tab").Count
                objTab.IsVisible = CBool(Attribute(xmlTab, "visible", "true"))
                objTab.IsDeleted = CBool(Attribute(xmlTab, "deleted", "false"))
                objTab.DisableLink = CBool(Attribute(xmlTab, "disableLink", "false"))
                objTab.Url = xmlTab.GetAttribute("url")
                objTab.Description = xmlTab.GetAttribute("description")
                objTab.KeyWords = xmlTab.GetAttribute("keywords")
                objTab.AuthorizedRoles = Attribute(xmlTab, "roles", "All Users")
                ' The portal's admin page (adminTab) and every page under it
                objTab.IsAdminTab = xmlTab.SelectSingleNode("ancestor-or-self::tab[@id = /*/@adminTab]") IsNot Nothing
                objPortal.DesktopTabs.Add(objTab)
            Next

            For Each xmlModule As XmlElement In xmlRoot.SelectNodes("//module")
                Dim objModule As New ModuleInfo
                objModule.ModuleID = CInt(xmlModule.GetAttribute("id"))
                ' A module stands on one page here, so its tab module is the module itself.
                objModule.TabModuleID = objModule.ModuleID
                objModule.TabID = CInt(CType(xmlModule.ParentNode, XmlElement).GetAttribute("id"))
                objModule.ModuleTitle = xmlModule.GetAttribute("title")
                objModule.ControlSrc = xmlModule.GetAttribute("control")
                objModule.SettingsSrc = xmlModule.GetAttribute("settings")
                For Each xmlSetting As XmlElement In xmlModule.SelectNodes("setting")
                    objModule.Settings(xmlSetting.GetAttribute("name")) = xmlSetting.GetAttribute("value")
                Next
                objPortal.Modules.Add(objModule)
            Next

            Dim strTabId As String = HttpContext.Current.Request.QueryString("tabid")
            objPortal.ActiveTabId = If(String.IsNullOrEmpty(strTabId), CType(objPortal.DesktopTabs(0), TabInfo).TabID, CInt(strTabId))
            Return objPortal
        End Function

        Private Shared Function Attribute(ByVal xmlNode As XmlElement, ByVal name As String, ByVal defaultValue As String) As String
            Return If(xmlNode.HasAttribute(name), xmlNode.GetAttribute(name), defaultValue)
        End Function
    End Class

End Namespace
