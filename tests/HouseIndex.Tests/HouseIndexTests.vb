Imports System.Net.Http
Imports Xunit

''' <summary>
''' What both parts do, each run through the host page as a visitor's browser would, and the
''' rules they rest on. Every test writes its own portal and requests the hidden page 100, which
''' holds the part's site index.
''' </summary>
<Collection("Host")>
Public Class HouseIndexTests
    ''' <summary>
    ''' xUnit gives every class in the "Host" collection the same Host and runs them one at a time,
    ''' so each test writes its whole portal before it makes requests.
    ''' </summary>
    Private ReadOnly Host As Host

    Public Sub New(host As Host)
        Me.Host = host
    End Sub

    ''' <summary>The word of the part's CSS class names: PageName in 001, TabName in 002.</summary>
    Private Shared Function Word(part As String) As String
        Return If(part = "Drasano", "Page", "Tab")
    End Function

    Private Shared Function Setting(name As String, value As String) As String
        Return $"<setting name='{name}' value='{value}' />"
    End Function

    ''' <summary>The settings screen's choices: the checked boxes, then the prefix as txtCssClassPrefix=value.</summary>
    Private Shared Function Choices(fields As Dictionary(Of String, String)) As String()
        ' Drops ASP.NET's own "__" fields and cuts each name up to its first "$"
        ' (Module9$chkShowAdmin gives chkShowAdmin). It adds "=value" unless the value is "on".
        ' The array assertions depend on the page's input order.
        Return fields.Where(Function(f) Not f.Key.StartsWith("__")).
            Select(Function(f) f.Key.Substring(f.Key.IndexOf("$") + 1) & If(f.Value = "on", "", "=" & f.Value)).ToArray()
    End Function

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub SiteIndexListsThePagesNestedWithLinksDetailsAndModules(part As String)
        Host.WritePortal(part,
            "<tab id='1' name='Home' description='Start' keywords='welcome'><module id='5' title='News' /><module id='6' title='Links' />" &
            "<tab id='2' name='About'><tab id='3' name='Team' /></tab><tab id='4' name='Attic' visible='false' /><tab id='5' name='Gone' deleted='true' /></tab>" &
            "<tab id='6' name='Print' url='javascript:print()' /><tab id='7' name='Section' disableLink='true' /><tab id='8' name='Old' deleted='true' />" &
            "<tab id='90' name='Admin'><tab id='91' name='Users' /></tab>")
        Dim html As String = Host.GetPage()
        Dim w As String = Word(part)
        ' Out: hidden Attic, deleted Gone and Old, admin page 90 with Users, and hidden page 100.
        ' In: Print, which only links elsewhere, and Section, whose link is disabled.
        Assert.Equal("[Home [About [Team]] Print Section]", Host.Outline(html))
        Assert.Contains($"<a href=""/Default.aspx?tabid=1""><span class=""{w}Name"">Home</span></a>: <span class=""{w}Description"">Start</span> (<span class=""{w}Keywords"">welcome</span>)", html)
        ' A page with its own Url gets href "#" with the Url as onclick; Section, below, gets a
        ' name with no link.
        Assert.Contains($"<a href=""#"" onclick=""javascript:print()""><span class=""{w}Name"">Print</span></a>", html)
        Assert.Contains($"<li class=""{w}Item""><span class=""{w}Name"">Section</span>", html)
        Assert.Contains("… News, Links</span>", html)
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub ShowAdminListsEveryRootPageTheVisitorMaySee(part As String)
        Host.WritePortal(part,
            "<tab id='1' name='Home' /><tab id='2' name='Members' roles='Subscribers' /><tab id='3' name='Gone' deleted='true' />" &
            "<tab id='90' name='Admin' roles='Administrators'><tab id='91' name='Users' roles='Administrators' /></tab>",
            Setting("ShowAdmin", "True"), "<user roles='Registered Users;Administrators' />")
        ' The visitor lacks Subscribers, so Members drops out. With ShowAdmin, the
        ' Administrators-only Admin page and its child Users appear, and so does the hidden root
        ' Index, although ShowHidden is unset.
        Assert.Equal("[Home Admin [Users] Index]", Host.Outline(Host.GetPage()))
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub SettingsScreenShowsTheStoredChoicesAndDefaultsForTheRest(part As String)
        Host.WritePortal(part, "", Setting("ShowAdmin", "True") & Setting("DescriptionsVisible", "False") & Setting("CssClassPrefix", "my"))
        Dim fields As Dictionary(Of String, String) = Host.FormFields(Host.GetPage("&mid=9&ctl=Settings"))
        ' Unchecked boxes post nothing. Stored ShowAdmin shows checked and stored
        ' DescriptionsVisible False shows unchecked. The unstored KeywordsVisible and
        ' ModulesVisible default to checked, while ShowHidden and SortByTabName default to
        ' unchecked.
        Assert.Equal({"chkShowAdmin", "chkKeywordsVisible", "chkModulesVisible", "txtCssClassPrefix=my"}, Choices(fields))
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub UpdateStoresAllSevenChoicesAndThePageRendersWithThem(part As String)
        Host.WritePortal(part,
            "<tab id='1' name='Zed' description='Last' keywords='tree'><module id='5' title='News' />" &
            "<tab id='2' name='Yew' /><tab id='3' name='Fir' visible='false' /><tab id='4' name='Ash' /></tab>" &
            "<tab id='5' name='Hidden' visible='false' /><tab id='90' name='Admin' />")
        ' Keeps only the "__" fields, such as view state. The three visibility boxes are then
        ' posted absent and stored as False, which makes seven stored choices with the three boxes
        ' and the prefix set below.
        Dim posted As Dictionary(Of String, String) = Host.FormFields(Host.GetPage("&mid=9&ctl=Settings")).
            Where(Function(f) f.Key.StartsWith("__")).ToDictionary(Function(f) f.Key, Function(f) f.Value)
        For Each name As String In {"chkShowHidden", "chkShowAdmin", "chkSortByTabName"}
            posted("Module9$" & name) = "on"
        Next
        posted("Module9$txtCssClassPrefix") = "x"
        ' The button sits directly in the host page, so it posts as cmdUpdate with no prefix,
        ' which raises the Click that calls UpdateSettings.
        posted("cmdUpdate") = "Update"

        Dim response As HttpResponseMessage = Host.Client.PostAsync("Default.aspx?tabid=100&mid=9&ctl=Settings", New FormUrlEncodedContent(posted)).Result
        ' HttpClient follows redirects, so the final address shows that the post ended in a
        ' redirect to the plain view.
        Assert.Equal("/Default.aspx?tabid=100", response.RequestMessage.RequestUri.PathAndQuery)
        Dim html As String = response.Content.ReadAsStringAsync().Result
        ' ShowHidden adds Fir, Hidden and Index, and ShowAdmin adds Admin. The name sort orders
        ' each level on its own.
        Assert.Equal("[Admin Hidden Index Zed [Ash Fir Yew]]", Host.Outline(html))
        Assert.Contains($"<li class=""x{Word(part)}Item"">", html)
        Assert.DoesNotContain("Last", html)
        Assert.DoesNotContain("tree", html)
        Assert.DoesNotContain("News", html)
        Assert.Equal({"chkShowHidden", "chkShowAdmin", "chkSortByTabName", "txtCssClassPrefix=x"}, Choices(Host.FormFields(Host.GetPage("&mid=9&ctl=Settings"))))
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub StoredChoiceThatIsNotTrueOrFalseShowsTheLoadError(part As String)
        Host.WritePortal(part, "<tab id='1' name='Home' />", Setting("KeywordsVisible", "yes"))
        ' "yes" cannot be read as a Boolean. The load error replaces the module's whole output, so
        ' the page has no lists.
        Dim view As String = Host.GetPage()
        Assert.Contains("<div class=""ModuleLoadError"">Error: ", view)
        Assert.Equal("", Host.Outline(view))
        Dim settings As String = Host.GetPage("&mid=9&ctl=Settings")
        Assert.Contains("<div class=""ModuleLoadError"">Error: ", settings)
        ' The settings control fails the same way, which leaves no choice fields.
        Assert.Empty(Choices(Host.FormFields(settings)))
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub RolesDropWholeSubtreesAndShowHiddenAddsHiddenPages(part As String)
        Dim tabs As String = "<tab id='1' name='Hall'><tab id='2' name='Study' roles='Registered Users'><tab id='3' name='Desk' /></tab>" &
            "<tab id='4' name='Attic' visible='false' /></tab><tab id='5' name='Door' roles='Unauthenticated Users' />"
        Host.WritePortal(part, tabs)
        ' With nobody signed in, Door (Unauthenticated Users) passes. Study needs Registered Users
        ' and drops out with its child Desk, and Attic is hidden, so Hall keeps an empty nested
        ' list, [].
        Assert.Equal("[Hall [] Door]", Host.Outline(Host.GetPage()))
        Host.WritePortal(part, tabs, Setting("ShowHidden", "True"), "<user roles='Registered Users' />")
        ' Once the visitor is signed in, Door drops out, Study and Desk appear, and ShowHidden
        ' adds Attic and Index.
        Assert.Equal("[Hall [Study [Desk] Attic] Index]", Host.Outline(Host.GetPage()))
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub ClassNamesAreEncodedAndEmptyDetailsGetNoSeparators(part As String)
        ' The value goes into the XML unescaped, and the XML reader decodes &lt;, so the stored
        ' prefix is a"< and must be encoded in every class attribute.
        Host.WritePortal(part, "<tab id='1' name='Plain'><module id='5' title='A' /><module id='6' title='B' /></tab><tab id='2' name='Tagged' keywords='k' />",
            Setting("CssClassPrefix", "a""&lt;"))
        Dim html As String = Host.GetPage()
        Dim c As String = "a&quot;&lt;" & Word(part)
        ' With no description or keywords, no ": " or parentheses follow the link, and the module
        ' titles come after a <br/> and CRLF. Tagged, below, has no modules but still gets an
        ' empty Modules span.
        Assert.Contains($"<li class=""{c}Item""><a href=""/Default.aspx?tabid=1""><span class=""{c}Name"">Plain</span></a><span class=""{c}Modules""><br/>{vbCrLf}… A, B</span>", html)
        Assert.Contains($"<span class=""{c}Name"">Tagged</span></a> (<span class=""{c}Keywords"">k</span>)<span class=""{c}Modules""></span>", html)
    End Sub

    <Theory, InlineData("Drasano"), InlineData("MelmeTra")>
    Public Sub SortByPageNameOrdersEachListLevel(part As String)
        Dim tabs As String = "<tab id='1' name='Zeta'><tab id='2' name='Yak' /><tab id='3' name='Ant' /></tab><tab id='4' name='Alpha' /><tab id='5' name='Mid' />"
        Host.WritePortal(part, tabs, Setting("SortByTabName", "True"))
        ' Sorted: roots Alpha, Mid, Zeta, and Zeta's children Ant, Yak. Unsorted, each level keeps
        ' the data file's order.
        Assert.Equal("[Alpha Mid Zeta [Ant Yak]]", Host.Outline(Host.GetPage()))
        Host.WritePortal(part, tabs, Setting("SortByTabName", "False"))
        Assert.Equal("[Zeta [Yak Ant] Alpha Mid]", Host.Outline(Host.GetPage()))
    End Sub
End Class
