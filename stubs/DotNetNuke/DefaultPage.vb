' Stand-in for the DotNetNuke portal host: its page (Default.aspx). ?tabid=N shows the modules
' placed on page N; &mid=M&ctl=Settings shows module M's settings control with an Update button.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Portals

''' <summary>
''' Stub page that lists the active tab's modules in one placeholder, each under its title with a
''' Settings link, or, for ctl=Settings, only module mid's settings control and an Update button; it
''' calls LoadSettings on first requests and UpdateSettings on click, using no skin or container.
''' </summary>
Public Class DefaultPage
    Inherits Page

    Protected phPane As PlaceHolder
    Private ctlSettings As ModuleSettingsBase

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        Dim objPortal As PortalSettings = PortalSettings.Current()
        Dim objTab As Entities.Tabs.TabInfo = New Entities.Tabs.TabController().GetTab(objPortal.ActiveTabId)
        Title = objTab.TabName
        phPane.Controls.Add(New LiteralControl("<h1>" & HttpUtility.HtmlEncode(objTab.TabName) & "</h1>"))
        For Each objModule As ModuleInfo In New ModuleController().GetPortalTabModules(objPortal.PortalId, objTab.TabID)
            If Request.QueryString("ctl") <> "Settings" Then
                phPane.Controls.Add(New LiteralControl("<h2>" & HttpUtility.HtmlEncode(objModule.ModuleTitle) & "</h2>"))
                If objModule.ControlSrc <> "" Then
                    phPane.Controls.Add(LoadModuleControl(objModule.ControlSrc, objModule))
                    Dim strSettingsUrl As String = Common.Globals.NavigateURL() & "&mid=" & objModule.ModuleID & "&ctl=Settings"
                    phPane.Controls.Add(New LiteralControl("<p><a href=""" & HttpUtility.HtmlAttributeEncode(strSettingsUrl) & """>Settings</a></p>"))
                End If
            ElseIf CStr(objModule.ModuleID) = Request.QueryString("mid") Then
                phPane.Controls.Add(New LiteralControl("<h2>" & HttpUtility.HtmlEncode(objModule.ModuleTitle) & ": Settings</h2>"))
                ctlSettings = CType(LoadModuleControl(objModule.SettingsSrc, objModule), ModuleSettingsBase)
                phPane.Controls.Add(ctlSettings)
                Dim cmdUpdate As New Button
                cmdUpdate.ID = "cmdUpdate"
                cmdUpdate.Text = "Update"
                AddHandler cmdUpdate.Click, AddressOf cmdUpdate_Click
                phPane.Controls.Add(cmdUpdate)
            End If
        Next
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If ctlSettings IsNot Nothing And Not IsPostBack Then ctlSettings.LoadSettings()
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs)
        ctlSettings.UpdateSettings()
    End Sub

    ''' <summary>Loads a module's control and hands it its module.</summary>
    Private Function LoadModuleControl(ByVal src As String, ByVal objModule As ModuleInfo) As PortalModuleBase
        Dim ctlModule As PortalModuleBase = CType(LoadControl("~/" & src), PortalModuleBase)
        ctlModule.ID = "Module" & objModule.ModuleID
        ctlModule.ModuleConfiguration = objModule
        Return ctlModule
    End Function

End Class
