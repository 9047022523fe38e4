' Edits the index module's display settings for one tab-module placement. LoadSettings reads each
' key from TabModuleSettings, with the same defaults the index view applies, and then BindControls
' copies the values into the check boxes and the text box. UpdateSettings reads the controls back,
' stores each value with UpdateTabModuleSetting and redirects to the page. Boolean values are
' stored as Boolean.ToString text, True or False, which is the form the index view parses.
Imports DotNetNuke
Imports System
Imports System.Web
Imports System.Web.Mail
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Localization

Public Class HouseIndexOptions
    Inherits Entities.Modules.ModuleSettingsBase

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Base Method Implementations "

    ''' <summary>
    ''' Working copies of the settings, shared by LoadSettings, BindControls and UpdateSettings
    ''' within one request.
    ''' </summary>
    Private ShowHidden As Boolean
    Private ShowAdmin As Boolean
    Private DescriptionsVisible As Boolean
    Private KeywordsVisible As Boolean
    Private ModulesVisible As Boolean
    Private SortByTabName As Boolean
    Private CssClassPrefix As String
    ''' <summary>
    ''' A stored value other than True or False makes Boolean.Parse throw. The catch reports it and
    ''' BindControls is skipped, so the controls keep their declared state.
    ''' </summary>
    Public Overrides Sub LoadSettings()
        Try

            'general settings
            If Not (TabModuleSettings.Item("ShowHidden") Is Nothing) Then
                ShowHidden = Boolean.Parse(TabModuleSettings.Item("ShowHidden").ToString)
            Else
                ShowHidden = False
            End If

            If Not (TabModuleSettings.Item("ShowAdmin") Is Nothing) Then
                ShowAdmin = Boolean.Parse(TabModuleSettings.Item("ShowAdmin").ToString)
            Else
                ShowAdmin = False
            End If

            'layout settings
            If Not (TabModuleSettings.Item("DescriptionsVisible") Is Nothing) Then
                DescriptionsVisible = Boolean.Parse(TabModuleSettings.Item("DescriptionsVisible").ToString)
            Else
                DescriptionsVisible = True
            End If

            If Not (TabModuleSettings.Item("KeywordsVisible") Is Nothing) Then
                KeywordsVisible = Boolean.Parse(TabModuleSettings.Item("KeywordsVisible").ToString)
            Else
                KeywordsVisible = True
            End If

            If Not (TabModuleSettings.Item("ModulesVisible") Is Nothing) Then
                ModulesVisible = Boolean.Parse(TabModuleSettings.Item("ModulesVisible").ToString)
            Else
                ModulesVisible = True
            End If

            If Not (TabModuleSettings.Item("SortByTabName") Is Nothing) Then
                SortByTabName = Boolean.Parse(TabModuleSettings.Item("SortByTabName").ToString)
            Else
                SortByTabName = False
            End If

            If Not (TabModuleSettings.Item("CssClassPrefix") Is Nothing) Then
                CssClassPrefix = CType(TabModuleSettings.Item("CssClassPrefix"), String)
            Else
                CssClassPrefix = ""
            End If

            ' Binding comes after all the reads, so the controls show the default for any key that
            ' is missing.
            BindControls()

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Private Sub BindControls()
        Try

            chkShowHidden.Checked = ShowHidden
            chkShowAdmin.Checked = ShowAdmin
            chkDescriptionsVisible.Checked = DescriptionsVisible
            chkKeywordsVisible.Checked = KeywordsVisible
            chkModulesVisible.Checked = ModulesVisible
            chkSortByTabName.Checked = SortByTabName
            txtCssClassPrefix.Text = CssClassPrefix

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

    Public Overrides Sub UpdateSettings()
        Try

            ' The fields are refreshed from the controls first, so the values stored are the ones
            ' the user sees rather than the ones LoadSettings read.
            ShowHidden = chkShowHidden.Checked
            ShowAdmin = chkShowAdmin.Checked
            DescriptionsVisible = chkDescriptionsVisible.Checked
            KeywordsVisible = chkKeywordsVisible.Checked
            ModulesVisible = chkModulesVisible.Checked
            SortByTabName = chkSortByTabName.Checked
            CssClassPrefix = txtCssClassPrefix.Text

            Dim objModules As New Entities.Modules.ModuleController

            ' Each setting is written under this TabModuleId, so every placement of the module
            ' keeps its own values.
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowHidden", ShowHidden.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowAdmin", ShowAdmin.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "DescriptionsVisible", DescriptionsVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "KeywordsVisible", KeywordsVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "ModulesVisible", ModulesVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "SortByTabName", SortByTabName.ToString)
            ' The prefix is stored exactly as typed, and the index view HTML-encodes it wherever
            ' it goes into a class attribute.
            objModules.UpdateTabModuleSetting(TabModuleId, "CssClassPrefix", CssClassPrefix)

            ' Redirect with True ends the response here and returns the user to the page, which
            ' then renders with the new settings.
            Response.Redirect(Globals.NavigateURL, True)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub

#End Region


End Class
