#Region " Namespaces "
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Localization
#End Region

''' -----------------------------------------------------------------------------
''' <summary>
''' The HouseIndexOptions Class provides the settings editor for the Module
''' </summary>
''' -----------------------------------------------------------------------------
Partial Public Class HouseIndexOptions
    Inherits ModuleSettingsBase

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object
#End Region

#Region " Local Variables "
    ''' <summary>
    ''' These fields carry the settings between LoadSettings, BindControls and UpdateSettings. Each
    ''' has a tab module setting key of the same name that HouseIndex.LoadSettings also reads, so
    ''' the key names and defaults must stay matched in both classes.
    ''' </summary>
    Private ShowHidden As Boolean
    Private ShowAdmin As Boolean
    Private DescriptionsVisible As Boolean
    Private KeywordsVisible As Boolean
    Private ModulesVisible As Boolean
    Private SortByTabName As Boolean
    Private CssClassPrefix As String
#End Region

#Region " Page Events "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page.Init Event
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">An EventArgs object that contains the event data.</param>
    ''' <remarks>
    ''' Runs when the control is initialized
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()

    End Sub
#End Region

#Region " Control Methods "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' LoadSettings loads the Settings from the Database and displays them
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub LoadSettings()
        Try
            ' Load Settings
            If (TabModuleSettings("ShowHidden") IsNot Nothing) Then
                ' Boolean.Parse accepts only "True" or "False", in any case and with surrounding
                ' spaces. Any other stored text throws, and the Catch below abandons the load, so
                ' the controls are never bound.
                ShowHidden = Boolean.Parse(TabModuleSettings("ShowHidden").ToString)
            Else
                ShowHidden = False ' Default Value
            End If

            If (TabModuleSettings("ShowAdmin") IsNot Nothing) Then
                ShowAdmin = Boolean.Parse(TabModuleSettings("ShowAdmin").ToString)
            Else
                ShowAdmin = False ' Default Value
            End If

            If (TabModuleSettings("DescriptionsVisible") IsNot Nothing) Then
                DescriptionsVisible = Boolean.Parse(TabModuleSettings("DescriptionsVisible").ToString)
            Else
                ' Descriptions, keywords and module titles default to shown, while hidden pages,
                ' admin pages and sorting by name default to off. HouseIndex.LoadSettings uses the
                ' same defaults.
                DescriptionsVisible = True ' Default Value
            End If

            If (TabModuleSettings("KeywordsVisible") IsNot Nothing) Then
                KeywordsVisible = Boolean.Parse(TabModuleSettings("KeywordsVisible").ToString)
            Else
                KeywordsVisible = True ' Default Value
            End If

            If (TabModuleSettings("ModulesVisible") IsNot Nothing) Then
                ModulesVisible = Boolean.Parse(TabModuleSettings("ModulesVisible").ToString)
            Else
                ModulesVisible = True ' Default Value
            End If

            If (TabModuleSettings("SortByTabName") IsNot Nothing) Then
                SortByTabName = Boolean.Parse(TabModuleSettings("SortByTabName").ToString)
            Else
                SortByTabName = False  ' Default Value
            End If

            If (TabModuleSettings("CssClassPrefix") IsNot Nothing) Then
                ' The prefix is stored exactly as typed; it is HTML-attribute-encoded only when
                ' HouseIndex writes it into a class attribute.
                CssClassPrefix = CStr(TabModuleSettings("CssClassPrefix"))
            Else
                CssClassPrefix = "" ' Default Value
            End If

            ' Bind the controls to the settings
            BindControls()

        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' BindControls sets the Control Values to the Setting Values which were Loaded
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub BindControls()
        Try

            ' Set the Page Controls to the values just loaded from settings
            chkShowHidden.Checked = ShowHidden
            chkShowAdmin.Checked = ShowAdmin
            chkDescriptionsVisible.Checked = DescriptionsVisible
            chkKeywordsVisible.Checked = KeywordsVisible
            chkModulesVisible.Checked = ModulesVisible
            chkSortByTabName.Checked = SortByTabName
            txtCssClassPrefix.Text = CssClassPrefix
        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' UpdateSettings saves the modified settings Values to the Database
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub UpdateSettings()
        Try
            ' Get the values entered by the user and save them as member variables
            ShowHidden = chkShowHidden.Checked
            ShowAdmin = chkShowAdmin.Checked
            DescriptionsVisible = chkDescriptionsVisible.Checked
            KeywordsVisible = chkKeywordsVisible.Checked
            ModulesVisible = chkModulesVisible.Checked
            SortByTabName = chkSortByTabName.Checked
            ' An empty text box saves an empty prefix, which yields unprefixed class names such as
            ' "PageList".
            CssClassPrefix = txtCssClassPrefix.Text()

            ' Update the module settings in the database
            Dim objModules As New ModuleController

            ' Boolean.ToString writes "True" or "False", the form both LoadSettings methods parse
            ' back. Keys are saved one at a time, so a failure part-way leaves the earlier keys
            ' already saved.
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowHidden", ShowHidden.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "ShowAdmin", ShowAdmin.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "DescriptionsVisible", DescriptionsVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "KeywordsVisible", KeywordsVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "ModulesVisible", ModulesVisible.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "SortByTabName", SortByTabName.ToString)
            objModules.UpdateTabModuleSetting(TabModuleId, "CssClassPrefix", CssClassPrefix)

            ' Redirect back to the main page
            Response.Redirect(Common.Globals.NavigateURL(), True)

        Catch exc As Exception            'Module failed to save 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Sub
#End Region

End Class
