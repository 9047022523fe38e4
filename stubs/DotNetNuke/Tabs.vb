' Stand-in for the DotNetNuke portal host: the portal's pages, as PortalSettings reads them from
' the portal data file.
Namespace Entities.Tabs

    ''' <summary>
    ''' A page of the portal.
    ''' </summary>
    Public Class TabInfo
        Public TabID As Integer
        Public TabName As String
        ''' <summary>The parent page's TabID; -1 for a root page.</summary>
        Public ParentId As Integer = -1
        ''' <summary>The depth below the root pages, which are level 0.</summary>
        Public Level As Integer
        Public IsVisible As Boolean = True
        Public IsDeleted As Boolean
        Public DisableLink As Boolean
        Public Description As String = ""
        Public KeyWords As String = ""
        ''' <summary>The roles that may see the page, separated by ";".</summary>
        Public AuthorizedRoles As String = ""
        ''' <summary>The link of a page that points elsewhere, such as "javascript:..."; empty for a page of its own.</summary>
        Public Url As String = ""
        ''' <summary>The portal's admin page or a page under it.</summary>
        Public IsAdminTab As Boolean

        ''' <summary>
        ''' The page's link: its own address on the host, or its Url where it has one.
        ''' </summary>
        Public ReadOnly Property FullUrl() As String
            Get
                If Url <> "" Then Return Url
                Return Common.Globals.NavigateURL(TabID)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Looks up the current portal's pages.
    ''' </summary>
    Public Class TabController

        ''' <summary>The page with this TabID, or Nothing.</summary>
        Public Function GetTab(ByVal tabId As Integer) As TabInfo
            For Each objTab As TabInfo In Entities.Portals.PortalSettings.Current().DesktopTabs
                If objTab.TabID = tabId Then Return objTab
            Next
            Return Nothing
        End Function

        ''' <summary>The pages directly under this page, deleted and hidden ones included, in portal order.</summary>
        Public Function GetTabsByParentId(ByVal parentId As Integer) As ArrayList
            Dim colTabs As New ArrayList
            For Each objTab As TabInfo In Entities.Portals.PortalSettings.Current().DesktopTabs
                If objTab.ParentId = parentId Then colTabs.Add(objTab)
            Next
            Return colTabs
        End Function
    End Class

End Namespace
