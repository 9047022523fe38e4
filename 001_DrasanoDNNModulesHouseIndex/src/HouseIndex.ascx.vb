#Region " Namespaces "
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Localization
Imports System.Text
#End Region

''' -----------------------------------------------------------------------------
''' <summary>
''' Namespace:  Drasano.DNN.Modules.HouseIndex
''' Project:    Drasano.DNN.Modules.HouseIndex
''' Class:      HouseIndex
''' </summary>
''' <remarks>
''' The HouseIndex Class provides the UI for the Module
''' </remarks>
''' -----------------------------------------------------------------------------
Partial Public Class HouseIndex
    Inherits Entities.Modules.PortalModuleBase

#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object
#End Region

#Region " Local Variables "
    ''' <summary>
    ''' LoadSettings fills these from the same keys and with the same defaults that
    ''' HouseIndexOptions writes. BindIndex and the render methods read them, so LoadSettings must
    ''' run first.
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

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page_Load runs when the control is loaded
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">An EventArgs object that contains the event data.</param>
    ''' -----------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Settings and the index are built only on the first request. On a postback the Literal
        ' keeps its text through view state, and these fields stay at their type defaults.
        Try
            ' Load the module settings if not in a Post Back
            If (Not Page.IsPostBack) Then
                ' Load the Module Settings
                LoadSettings()
                ' Bind the Site Index
                BindIndex()
            End If
        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
#End Region

#Region " Control Methods "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' LoadSettings loads the Settings from the Database
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub LoadSettings()
        Try
            ' Load Settings
            If (Settings("ShowHidden") IsNot Nothing) Then
                ShowHidden = Boolean.Parse(Settings("ShowHidden").ToString)
            Else
                ShowHidden = False ' Default Value
            End If

            If (Settings("ShowAdmin") IsNot Nothing) Then
                ShowAdmin = Boolean.Parse(Settings("ShowAdmin").ToString)
            Else
                ShowAdmin = False ' Default Value
            End If

            If (Settings("DescriptionsVisible") IsNot Nothing) Then
                DescriptionsVisible = Boolean.Parse(Settings("DescriptionsVisible").ToString)
            Else
                DescriptionsVisible = True ' Default Value
            End If

            If (Settings("KeywordsVisible") IsNot Nothing) Then
                KeywordsVisible = Boolean.Parse(Settings("KeywordsVisible").ToString)
            Else
                KeywordsVisible = True ' Default Value
            End If

            If (Settings("ModulesVisible") IsNot Nothing) Then
                ModulesVisible = Boolean.Parse(Settings("ModulesVisible").ToString)
            Else
                ModulesVisible = True ' Default Value
            End If

            If (Settings("SortByTabName") IsNot Nothing) Then
                SortByTabName = Boolean.Parse(Settings("SortByTabName").ToString)
            Else
                SortByTabName = False  ' Default Value
            End If

            If (Settings("CssClassPrefix") IsNot Nothing) Then
                CssClassPrefix = CStr(Settings("CssClassPrefix"))
            Else
                CssClassPrefix = "" ' Default Value
            End If

        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' BindIndex loads the HouseIndex and displays it
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub BindIndex()
        Try
            Dim htmTableOfContents As New StringBuilder
            Dim colTabs As System.Collections.ArrayList

            ' The admin branch walks every desktop tab without the GetPortalTabs filter, so
            ' ShowHidden does not limit which root tabs appear here. Per-user access is still
            ' checked in RenderTab.
            If ShowAdmin Then ' Admin Output
                ' Instantiate and populate the Tab Collection
                If (PortalSettings.DesktopTabs IsNot Nothing) Then
                    ' Loop through each item 
                    htmTableOfContents.Append("<ul class=""" & CssClassName("PageList") & """>")
                    For Each objitem As Entities.Tabs.TabInfo In SortTabs(PortalSettings.DesktopTabs)
                        ' Check if it is the root tab and not deleted
                        If (objitem.ParentId < 1 And Not objitem.IsDeleted) Then
                            htmTableOfContents.Append(RenderTab(objitem.TabID))
                        End If
                    Next
                    htmTableOfContents.Append("</ul>")
                End If
            Else ' Public Output
                ' GetPortalTabs filters the desktop tabs, and ShowHidden is passed through to it.
                colTabs = Common.Globals.GetPortalTabs(PortalSettings.DesktopTabs, False, ShowHidden, False, True)
                If (colTabs IsNot Nothing) Then
                    ' Loop through each item 
                    htmTableOfContents.Append("<ul class=""" & CssClassName("PageList") & """>")
                    For Each objitem As Entities.Tabs.TabInfo In SortTabs(colTabs)
                        ' Check if it is the root tab and not deleted
                        If (objitem.ParentId < 1 And Not objitem.IsDeleted) Then
                            htmTableOfContents.Append(RenderTab(objitem.TabID))
                        End If
                    Next
                End If
                htmTableOfContents.Append("</ul>")
            End If

            ' Set the Text for the Literal
            Me.litIndex.Text = htmTableOfContents.ToString

        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' RenderTabList will recurse through the tabs rendering a Tab item
    ''' </summary>
    ''' <returns>
    ''' An HTML string representing the list of child tabs.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Function RenderTabList(ByVal parentId As Integer) As String
        Try
            Dim htmOutput As New StringBuilder
            Dim objTabinfo As Entities.Tabs.TabInfo
            Dim objTabcontroller As New Entities.Tabs.TabController
            Dim colTabs As System.Collections.ArrayList
            Dim intParentLevel As Integer

            ' Get the Current Tab
            objTabinfo = objTabcontroller.GetTab(parentId)
            ' The parent's Level is used below to keep only tabs exactly one level deeper.
            intParentLevel = objTabinfo.Level

            ' Get the Tabs for the ParentID
            colTabs = objTabcontroller.GetTabsByParentId(parentId)
            ' Set the Text for the Literal
            htmOutput.Append("<ul>" & vbCrLf)
            If (colTabs IsNot Nothing) Then
                ' Loop through each item 
                For Each objitem As Entities.Tabs.TabInfo In SortTabs(colTabs)
                    ' Only render a Tab item if it is Visible
                    If (Not objitem.IsDeleted And ((objitem.IsVisible) Or ShowHidden) AndAlso objitem.Level = intParentLevel + 1) Then
                        htmOutput.Append(RenderTab(objitem.TabID))
                    End If
                Next
            End If
            htmOutput.Append("</ul>" & vbCrLf)
            ' If any step throws, the exception is reported and the function returns Nothing.
            ' StringBuilder.Append adds nothing for Nothing, so the parent item renders without
            ' its child list.
            Return htmOutput.ToString()
        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' RenderTab renders a Tab Item
    ''' </summary>
    ''' <param name="itemId">
    ''' The ID of the Tab to display.
    ''' </param>
    ''' <returns>
    ''' An HTML string representing the tab and its children.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Function RenderTab(ByVal itemId As Integer) As String
        Try
            Dim htmItem As New StringBuilder
            Dim objTabinfo As Entities.Tabs.TabInfo
            Dim objTabcontroller As New Entities.Tabs.TabController
            Dim htmText As String

            ' Get the Current Tab
            objTabinfo = objTabcontroller.GetTab(itemId)

            ' Check to see if the item can be viewed by the current user
            If (Security.PortalSecurity.IsInRoles(objTabinfo.AuthorizedRoles)) Then
                ' Render the tab
                htmItem.Append("<li class=""" & CssClassName("PageItem") & """>")
                ' Tab names are HTML-encoded, so markup in a name shows as text.
                htmText = "<span class=""" & CssClassName("PageName") & """>" & System.Web.HttpUtility.HtmlEncode(objTabinfo.TabName) & "</span>"
                If (objTabinfo.DisableLink) Then
                    htmItem.Append(htmText)
                Else
                    ' Any URL containing "javascript:" anywhere, matched case-sensitively, goes
                    ' into onclick with href="#"; other URLs go into href. Both are
                    ' attribute-encoded because they sit inside double-quoted attributes.
                    If objTabinfo.FullUrl.IndexOf("javascript:") = -1 Then
                        htmItem.Append("<a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(objTabinfo.FullUrl) & """>" & htmText & "</a>")
                    Else
                        htmItem.Append("<a href=""#"" onclick=""" & System.Web.HttpUtility.HtmlAttributeEncode(objTabinfo.FullUrl) & """>" & htmText & "</a>")
                    End If
                End If
                ' The description and keywords are appended only when they are non-empty, so an
                ' item with neither gets no stray separators.
                If DescriptionsVisible And objTabinfo.Description.Length > 0 Then
                    htmItem.Append(": <span class=""" & CssClassName("PageDescription") & """>" & System.Web.HttpUtility.HtmlEncode(objTabinfo.Description) & "</span>")
                End If
                If KeywordsVisible And objTabinfo.KeyWords.Length > 0 Then
                    htmItem.Append(" (<span class=""" & CssClassName("PageKeywords") & """>" & System.Web.HttpUtility.HtmlEncode(objTabinfo.KeyWords) & "</span>)")
                End If
                ' Module titles are added before the child list, so they appear under the page
                ' name and above its subpages.
                If ModulesVisible Then
                    htmItem.Append(RenderModuleList(objTabinfo.TabID))
                End If
                ' Show Child Tabs
                If objTabcontroller.GetTabsByParentId(objTabinfo.TabID).Count > 0 Then
                    ' RenderTab and RenderTabList call each other, one round per level of tab
                    ' depth. GetTabsByParentId runs here for the check and again inside
                    ' RenderTabList.
                    htmItem.Append(vbCrLf & RenderTabList(objTabinfo.TabID))
                End If
                htmItem.Append("</li>" & vbCrLf)
            Else
                ' A tab the user is not authorized for yields an empty string. Its whole subtree
                ' is dropped with it, including children the user could see.
                Return ""
            End If
            Return htmItem.ToString()
        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' RenderModuleList renders the Modules for a Tab
    ''' </summary>
    ''' <param name="tabId">
    ''' The ID of the Tab to display.
    ''' </param>
    ''' <returns>
    ''' An HTML string listing the module titles of the tab.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Function RenderModuleList(ByVal tabId As Integer) As String
        Try
            Dim htmItem As New StringBuilder
            Dim colModules As System.Collections.ArrayList
            Dim objModules As New Entities.Modules.ModuleController

            'Get the list of modules
            colModules = objModules.GetPortalTabModules(PortalId, tabId)

            ' If module list is not nothing then loop through modules
            If Not colModules Is Nothing And colModules.Count > 0 Then
                htmItem.Append("<br/>" & vbCrLf)
                ' Each title is followed by ", ", and the trailing separator is trimmed when the
                ' span is built.
                htmItem.Append(Chr(133) & " ")
                For Each objModule As ModuleInfo In colModules
                    htmItem.Append(System.Web.HttpUtility.HtmlEncode(objModule.ModuleTitle) & ", ")
                Next objModule
            End If

            ' Trim removes commas and spaces from both ends, so "A, B, " becomes "A, B". A last
            ' title that itself ends in a comma or space loses those characters too. The span is
            ' emitted even when the tab has no modules.
            Return "<span class=""" & CssClassName("PageModules") & """>" & htmItem.ToString.Trim(", ".ToCharArray) & "</span>"
        Catch exc As Exception            'Module failed to load 
            ProcessModuleLoadException(Me, exc)

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' GetCssClass returns the proper string to use as a CSS name for the main list
    ''' </summary>
    ''' <returns>
    ''' A string with a CSS class.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function GetCssClass() As String
        ' Unlike CssClassName, this value is not HTML-attribute-encoded.
        Return CssClassPrefix & "PageList"
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' SortTabs orders the tabs of one list level by tab name when SortByTabName is set
    ''' </summary>
    ''' <param name="colTabs">
    ''' The tabs of one list level.
    ''' </param>
    ''' <returns>
    ''' The tabs in name order, or the list itself in portal order.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Function SortTabs(ByVal colTabs As System.Collections.ArrayList) As System.Collections.IEnumerable
        If SortByTabName Then
            ' OrderBy yields a sorted copy, so a shared list such as PortalSettings.DesktopTabs
            ' keeps its order.
            Return colTabs.Cast(Of Entities.Tabs.TabInfo)().OrderBy(Function(objTab) objTab.TabName)
        End If
        Return colTabs
    End Function

    Private Function CssClassName(ByVal name As String) As String
        ' The prefix is text entered on the settings screen, so it is attribute-encoded here.
        ' Prefix "Site" with "PageItem" gives "SitePageItem", and an empty prefix leaves the bare
        ' name.
        Return System.Web.HttpUtility.HtmlAttributeEncode(CssClassPrefix & name)
    End Function

#End Region

End Class
