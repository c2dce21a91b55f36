''' <summary>
''' Sign-in, start and the client scripts that the page loads
''' </summary>
Public Class HostTests
    <Fact>
    Public Sub PageSendsToSignInUntilSignedIn()
        Dim browser As New Site
        browser.Open(Site.InPatient)
        ' A browser that has not signed in is sent to the sign-in page, and the ReturnUrl query it
        ' carries is what lets sign-in send the user back to the feedback page.
        Assert.Equal("/Login.aspx", browser.LastUrl.AbsolutePath)
        Assert.Contains("ReturnUrl=", browser.LastUrl.Query)

        ' Once signed in as U1, the same request renders the page with the seeded patient name
        ' filled in.
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Equal("Ravi Kumar", Site.Attr(Site.Tag(html, "txtPtName"), "value"))
    End Sub

    <Fact>
    Public Sub ScriptsThatThePageNamesAreServed()
        Dim browser As Site = Site.SignedIn("U1")
        Dim html As String = browser.Open(Site.InPatient)
        ' The pattern captures each script the page names, both the relative ../scripts paths and
        ' the page's own script. Each is fetched under /PF/, which mirrors how a relative src
        ' resolves against the page's folder.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "<script src=""(\.\./scripts/[^""]+|PatientFeedBackUpdateAction\.js)""")
            Assert.NotEmpty(browser.GetText("/PF/" & m.Groups(1).Value))
        Next
        Dim script As String = browser.GetText("/PF/PatientFeedBackUpdateAction.js")
        ' These are the functions and element selectors that the page's own script has to define
        ' for the page to work.
        For Each name As String In {"function ShowError", "function ShowSuccess", "function visibleaction", "#btnPrint", "#CloseButton", "#AttachView"}
            Assert.Contains(name, script)
        Next
        Assert.Contains("jQuery", browser.GetText("/scripts/jquery-ui/dist/jquery-ui.min.js"))
    End Sub
End Class
