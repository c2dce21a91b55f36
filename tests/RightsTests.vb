Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Verify rights and the attachment link: SettingsBLL and MenuBLL through the page
''' </summary>
Public Class RightsTests
    <Fact>
    Public Sub VerifiedBoxNeedsTheVerifyRight()
        ' U2 is put in both groups but has no verify menu entry, so only U1 is shown the verified
        ' box.
        Site.Reset("INSERT INTO pfusergroup VALUES ('U2', 'G1'), ('U2', 'G2');")
        Assert.NotEqual("", Site.Tag(Site.SignedIn("U1").Open(Site.InPatient), "chkStatus"))
        Assert.Equal("", Site.Tag(Site.SignedIn("U2").Open(Site.InPatient), "chkStatus"))
    End Sub

    <Fact>
    Public Sub VerifiedFeedBackShowsUnVerifyToThoseWithTheRight()
        ' Once a feedback is verified, the box shows checked and disabled. The un-verify box
        ' depends on the user's UNVERIFY_CHECKBOX menu entry, and deleting that entry removes it.
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y';")
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Contains("checked", Site.Tag(html, "chkStatus"))
        Assert.Contains("disabled", Site.Tag(html, "chkStatus"))
        Assert.NotEqual("", Site.Tag(html, "chkUnverify"))
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y'; DELETE FROM usermenu WHERE cmenu_uniqueid = 'UNVERIFY_CHECKBOX';")
        html = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Contains("checked", Site.Tag(html, "chkStatus"))
        Assert.Equal("", Site.Tag(html, "chkUnverify"))
    End Sub

    <Fact>
    Public Sub AttachmentLinkFollowsTheSettings()
        Site.Reset()
        Dim browser As Site = Site.SignedIn("U1")
        Dim html As String = browser.Open(Site.InPatient)
        Dim url As String = Site.Attr(Site.Tag(html, "hdnNavigateUrl"), "value")
        ' The link is built from the patient number and the feedback serial under
        ' PatientFeedbacks. The out-patient feedback shows no DivImage.
        Assert.Equal("/PatientDocs/PT0001/PatientFeedbacks/FB0001.txt", url)
        Assert.NotEqual("", Site.Tag(html, "DivImage"))
        ' The URL is then requested, so the test also exercises serving it.
        browser.GetText(url)
        Assert.Equal("", Site.Tag(browser.Open(Site.OutPatient), "DivImage"))
    End Sub

    <Fact>
    Public Sub MenuDataIsThatHospitalsAndModules()
        ' Each added menu row differs from the two seeded ones by hospital, by module or by the
        ' type argument. Since only the seeded pair comes back, each of those arguments filters
        ' the result, and U2, who has no menu rows, gets none.
        Site.Reset("INSERT INTO cmenu VALUES ('H2_VERIFY', 'H2', 'PF', 'S', 'MM', 'x'), ('LAB_VERIFY', 'H1', 'LAB', 'S', 'MM', 'x'), ('PF_REPORT', 'H1', 'PF', 'R', 'MM', 'x');" &
                   "INSERT INTO usermenu VALUES ('U1', 'H2_VERIFY'), ('U1', 'LAB_VERIFY'), ('U1', 'PF_REPORT');")
        Dim dt As DataTable = New MenuBLL().GetUserMenuData("H1", "U1", "Tester", "PF", "S", "MM")
        Assert.Equal({"UNVERIFY_CHECKBOX", "VARIFYCHECKBOXENABLED"}, dt.AsEnumerable().Select(Function(r) r("CMENU_UNIQUEID").ToString()).OrderBy(Function(s) s))
        Assert.Equal(0, New MenuBLL().GetUserMenuData("H1", "U2", "Tester", "PF", "S", "MM").Rows.Count)
    End Sub
End Class
