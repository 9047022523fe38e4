' Stand-in for the DotNetNuke portal host: its common calls, its role check and its handling of a
' module's load error.
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Tabs

Namespace Common

    Public Module Globals

        ''' <summary>
        ''' The pages of tabs that pass the filters. Admin pages never pass: the callers add them
        ''' back themselves where they want them.
        ''' </summary>
        ''' <param name="includeNone">Puts a "None Specified" entry with TabID -1 first.</param>
        ''' <param name="includeURL">Lets pass the pages that only link elsewhere (TabInfo.Url).</param>
        Public Function GetPortalTabs(ByVal tabs As ArrayList, ByVal includeNone As Boolean, ByVal includeHidden As Boolean, ByVal includeDeleted As Boolean, ByVal includeURL As Boolean) As ArrayList
            Dim colTabs As New ArrayList
            If includeNone Then
                Dim objNone As New TabInfo
                objNone.TabID = -1
                objNone.TabName = "<None Specified>"
                colTabs.Add(objNone)
            End If
            For Each objTab As TabInfo In tabs
                If (objTab.IsVisible Or includeHidden) And (Not objTab.IsDeleted Or includeDeleted) And (objTab.Url = "" Or includeURL) And Not objTab.IsAdminTab Then
                    colTabs.Add(objTab)
                End If
            Next
            Return colTabs
        End Function

        ''' <summary>The address of the current page.</summary>
        Public Function NavigateURL() As String
            Return NavigateURL(PortalSettings.Current().ActiveTabId)
        End Function

        ''' <summary>The address of a page on the host.</summary>
        Public Function NavigateURL(ByVal tabId As Integer) As String
            Return VirtualPathUtility.ToAbsolute("~/Default.aspx") & "?tabid=" & tabId
        End Function

    End Module

End Namespace

Namespace Security

    Public Class PortalSecurity

        ''' <summary>
        ''' True where one of the roles (separated by ";") is "All Users", or "Unauthenticated
        ''' Users" while nobody is signed in, or one of the signed-in visitor's roles.
        ''' </summary>
        Public Shared Function IsInRoles(ByVal roles As String) As Boolean
            Dim colUserRoles As String() = PortalSettings.Current().UserRoles
            For Each strRole As String In roles.Split(";"c)
                If strRole = "All Users" Then Return True
                If colUserRoles Is Nothing Then
                    If strRole = "Unauthenticated Users" Then Return True
                ElseIf Array.IndexOf(colUserRoles, strRole) >= 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

End Namespace

Namespace Services

    Public Module Exceptions

        ''' <summary>
        ''' Shows the error's message in the control's place, so that the rest of the page still
        ''' renders. The ThreadAbortException of Response.Redirect(url, True) is no error.
        ''' </summary>
        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
            If TypeOf exc Is ThreadAbortException Then Return
            ctrl.Controls.Clear()
            ctrl.Controls.Add(New LiteralControl("<div class=""ModuleLoadError"">" & HttpUtility.HtmlEncode("Error: " & exc.Message) & "</div>"))
        End Sub

    End Module

End Namespace
