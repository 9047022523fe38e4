' Builds a nested HTML list of the portal's pages as a site index and writes it into one literal
' control. Page_Load calls LoadSettings, which fills the private flags from the module settings,
' and then BindIndex, which picks the root pages and hands each one to RenderTab. RenderTab and
' RenderTabList call each other to walk down the page tree, so each rendered item carries its own
' child list. RenderModuleList adds the titles of the modules on a page. All rendering reads the
' flags that LoadSettings sets, so LoadSettings must run first.
Imports DotNetNuke
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text

Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Security

Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Tabs



''' <summary>
''' Each rendering function catches its own errors and reports them through
''' ProcessModuleLoadException. A function that fails this way returns Nothing, which
''' StringBuilder.Append adds as no text, so a failing page drops out of the index while the rest
''' still renders.
''' </summary>
Public Class HouseIndex
    Inherits Entities.Modules.PortalModuleBase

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

#Region " Private Members "

    ''' <summary>
    ''' These flags hold for one request only, and LoadSettings fills them before any rendering
    ''' reads them.
    ''' </summary>
    Private ShowHidden As Boolean
    Private ShowAdmin As Boolean
    Private DescriptionsVisible As Boolean
    Private KeywordsVisible As Boolean
    Private ModulesVisible As Boolean
    Private SortByTabName As Boolean
    Private CssClassPrefix As String

#End Region


#Region " Private Methods "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only the first request reads the settings and binds the index; a postback reads
            ' neither.
            If Not Page.IsPostBack Then
                LoadSettings()
                BindIndex()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' When a key is missing, its default applies: hidden pages off, the full admin list off,
    ''' descriptions, keywords and module titles on, portal order, and no class prefix.
    ''' </summary>
    Private Sub LoadSettings()
        Try

            'general settings
            If Not (Settings.Item("ShowHidden") Is Nothing) Then
                ' Boolean.Parse accepts only True or False, in any letter case, which is the text
                ' the options control writes. Any other stored text throws, the catch below
                ' reports it, and the settings after it keep their field defaults.
                ShowHidden = Boolean.Parse(Settings.Item("ShowHidden").ToString)
            Else
                ShowHidden = False
            End If

            If Not (Settings.Item("ShowAdmin") Is Nothing) Then
                ShowAdmin = Boolean.Parse(Settings.Item("ShowAdmin").ToString)
            Else
                ShowAdmin = False
            End If

            'layout settings
            If Not (Settings.Item("DescriptionsVisible") Is Nothing) Then
                DescriptionsVisible = Boolean.Parse(Settings.Item("DescriptionsVisible").ToString)
            Else
                DescriptionsVisible = True
            End If

            If Not (Settings.Item("KeywordsVisible") Is Nothing) Then
                KeywordsVisible = Boolean.Parse(Settings.Item("KeywordsVisible").ToString)
            Else
                KeywordsVisible = True
            End If

            If Not (Settings.Item("ModulesVisible") Is Nothing) Then
                ModulesVisible = Boolean.Parse(Settings.Item("ModulesVisible").ToString)
            Else
                ModulesVisible = True
            End If

            If Not (Settings.Item("SortByTabName") Is Nothing) Then
                SortByTabName = Boolean.Parse(Settings.Item("SortByTabName").ToString)
            Else
                SortByTabName = False
            End If

            If Not (Settings.Item("CssClassPrefix") Is Nothing) Then
                ' The prefix goes in front of every CSS class name in the output, so the prefix
                ' "Site" gives the class "SiteTabItem".
                CssClassPrefix = CType(Settings("CssClassPrefix"), String)
            Else
                CssClassPrefix = ""
            End If

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Both branches list only pages with ParentId below 1 at the top level; deeper pages come out
    ''' through the recursion in RenderTab.
    ''' </summary>
    Private Sub BindIndex()
        Try

            Dim strOut As New StringBuilder
            Dim objTab As TabInfo

            ' With ShowAdmin set, the root list is the whole DesktopTabs collection, with no
            ' visibility filter at this level. Otherwise the list comes from
            ' Globals.GetPortalTabs, which receives the ShowHidden flag.
            If ShowAdmin Then

                'load full admin tab list of current or selected layout
                If Not (PortalSettings.DesktopTabs Is Nothing) Then
                    strOut.Append("<ul>")
                    For Each objTab In SortTabs(PortalSettings.DesktopTabs)
                        If objTab.ParentId < 1 And Not objTab.IsDeleted Then
                            strOut.Append(RenderTab(objTab.TabID))
                        End If
                    Next
                    strOut.Append("</ul>")
                End If

            Else

                'load reduced tab list
                Dim tabs As ArrayList = Globals.GetPortalTabs(PortalSettings.DesktopTabs, False, ShowHidden, False, True)
                Dim tab As TabInfo
                If Not (tabs Is Nothing) Then
                    strOut.Append("<ul>")
                    For Each tab In SortTabs(tabs)
                        If tab.ParentId < 1 And Not tab.IsDeleted Then
                            strOut.Append(RenderTab(tab.TabID))
                        End If
                    Next
                End If
                strOut.Append("</ul>")

            End If

            ' The literal receives the finished markup in one assignment. The render functions
            ' HTML-encode every page and module value they insert.
            litIndex.Text = strOut.ToString

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one &lt;ul&gt; holding the children of parentId, each rendered by RenderTab, which
    ''' calls back here for any child that has children of its own.
    ''' </summary>
    Private Function RenderTabList(ByVal parentId As Integer) As String
        Try

            Dim strOut As New StringBuilder
            Dim objTabs As New TabController
            Dim objTab As TabInfo

            objTab = objTabs.GetTab(parentId)

            ' The loop keeps only tabs exactly one level below the parent; with a parent at level
            ' 1, only level-2 tabs pass.
            Dim parentLevel As Integer = objTab.Level

            Dim arrTabs As ArrayList = objTabs.GetTabsByParentId(parentId)

            strOut.Append("<ul>" & vbCrLf)
            If Not (arrTabs Is Nothing) Then
                For Each objTab In SortTabs(arrTabs)
                    ' Deleted pages are always left out, and hidden pages appear only when
                    ' ShowHidden is set.
                    If Not objTab.IsDeleted And (objTab.IsVisible Or ShowHidden) Then
                        If objTab.Level = parentLevel + 1 Then
                            strOut.Append(RenderTab(objTab.TabID))
                        End If
                    End If
                Next
            End If
            strOut.Append("</ul>" & vbCrLf)

            RenderTabList = strOut.ToString

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Function

    ''' <summary>
    ''' Renders one &lt;li&gt; for a page: a link or plain name, then the optional description,
    ''' keywords and module titles, then a nested list of its children. It returns an empty string
    ''' when the current user is not in the page's authorized roles, which also hides the page's
    ''' whole subtree.
    ''' </summary>
    Private Function RenderTab(ByVal itemId As Integer) As String
        Try

            Dim strOut As New StringBuilder
            Dim objTabs As New TabController
            Dim objTab As TabInfo
            Dim tabname As String

            objTab = objTabs.GetTab(itemId)

            If PortalSecurity.IsInRoles(objTab.AuthorizedRoles) Then

                strOut.Append("<li class=" & Chr(34) & Server.HtmlEncode(CssClassPrefix) & "TabItem" & Chr(34) & ">")

                tabname = "<span class=" & Chr(34) & Server.HtmlEncode(CssClassPrefix) & "TabName" & Chr(34) & ">" & Server.HtmlEncode(objTab.TabName) & "</span>"
                If objTab.DisableLink Then
                    strOut.Append(tabname)
                ElseIf objTab.FullUrl.IndexOf("javascript:") = -1 Then
                    strOut.Append("<a href=" & Chr(34) & Server.HtmlEncode(objTab.FullUrl) & Chr(34) & ">" & tabname & "</a>")
                Else
                    ' A URL containing "javascript:" goes into onclick behind a "#" href, so
                    ' clicking the link runs the script instead of navigating.
                    strOut.Append("<a href=" & Chr(34) & "#" & Chr(34) & " onclick=" & Chr(34) & Server.HtmlEncode(objTab.FullUrl) & Chr(34) & ">" & tabname & "</a>")
                End If
                If DescriptionsVisible And objTab.Description.Length > 0 Then
                    strOut.Append(": <span class=" & Chr(34) & Server.HtmlEncode(CssClassPrefix) & "TabDescription" & Chr(34) & ">" & Server.HtmlEncode(objTab.Description) & "</span>")
                End If
                If KeywordsVisible And objTab.KeyWords.Length > 0 Then
                    strOut.Append(" (<span class=" & Chr(34) & Server.HtmlEncode(CssClassPrefix) & "TabKeywords" & Chr(34) & ">" & Server.HtmlEncode(objTab.KeyWords) & "</span>)")
                End If
                If ModulesVisible Then
                    strOut.Append(RenderModuleList(objTab.TabID))
                End If
                ' This count is taken before any filtering, so a page whose children are all
                ' deleted or hidden still gets an empty <ul>.
                If objTabs.GetTabsByParentId(objTab.TabID).Count > 0 Then
                    strOut.Append(vbCrLf & RenderTabList(objTab.TabID))
                End If
                strOut.Append("</li>" & vbCrLf)

            Else

                Return ""

            End If

            RenderTab = strOut.ToString

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Function

    ' With SortByTabName on, one list level in order of page name. The sorted copy leaves the
    ' list itself, such as PortalSettings.DesktopTabs, in portal order.
    Private Function SortTabs(ByVal tabs As ArrayList) As IEnumerable
        If SortByTabName Then
            Return tabs.Cast(Of TabInfo).OrderBy(Function(tab) tab.TabName)
        End If
        Return tabs
    End Function

    ''' <summary>
    ''' Returns a span holding the titles of the modules on the page, placed after a line break and
    ''' a marker character and joined by commas. With no modules, the span is empty.
    ''' </summary>
    Private Function RenderModuleList(ByVal tabId As Integer) As String
        Try

            Dim strOut As New StringBuilder
            Dim objModules As New DotNetNuke.Entities.Modules.ModuleController
            Dim arrModules As ArrayList
            Dim objModule As DotNetNuke.Entities.Modules.ModuleInfo

            arrModules = objModules.GetPortalTabModules(PortalId, tabId)

            If (Not (arrModules Is Nothing) And arrModules.Count > 0) Then
                strOut.Append("<br/>" & vbCrLf)
                strOut.Append(Chr(133) & " ")
                For Each objModule In arrModules
                    strOut.Append(Server.HtmlEncode(objModule.ModuleTitle) & ", ")
                Next
            End If

            ' Trimming with ", " removes the commas and spaces at the end of the text, so "News,
            ' Links, " becomes "News, Links".
            RenderModuleList = ("<span class=" & Chr(34) & Server.HtmlEncode(CssClassPrefix) & "TabModules" & Chr(34) & ">" & strOut.ToString.Trim(", ".ToCharArray) & "</span>")

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Function

#End Region

End Class
