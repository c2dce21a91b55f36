Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

''' <summary>
''' Save and Save &amp; Print: PatientFeedBackBLL's write side through the page
''' </summary>
Public Class SaveFeedBackTests
    ''' <summary>
    ''' Ordered by pfop_slno, so row indexes in the assertions follow option order: row 0 is O1, row
    ''' 1 is O2, row 2 is O3.
    ''' </summary>
    Private Shared Function Answers(ByVal fbSlNo As String) As DataTable
        Return Site.Rows("SELECT * FROM pfeedbackdetl WHERE pfb_slno = '" & fbSlNo & "' ORDER BY pfop_slno")
    End Function

    ''' <summary>
    ''' Takes the first row, so it throws when the feedback header is missing.
    ''' </summary>
    Private Shared Function FeedBack(ByVal fbSlNo As String) As DataRow
        Return Site.Rows("SELECT * FROM pfeedback WHERE pfb_slno = '" & fbSlNo & "'").Rows(0)
    End Function

    <Fact>
    Public Sub VerificationIsSaved()
        ' Reloads the sample data so every test starts from the same rows, with answers 4, 2 and
        ' 3.
        Site.Reset()
        Dim browser As Site = Site.SignedIn("U1")
        ' Click posts the form as the page rendered it; a Nothing value drops the field, which
        ' unticks a checkbox. Row 0 moves from rank 4 to 5 and row 1 loses its action flag.
        Dim html As String = browser.Click(Site.InPatient, "btnSave", New Dictionary(Of String, String) From {
            {Site.Row(0, "chk4"), Nothing}, {Site.Row(0, "chk5"), "on"}, {Site.Row(0, "txtRemarks"), "Very quick"},
            {Site.Row(0, "chkActionReq"), "on"}, {Site.Row(1, "chkActionReq"), Nothing},
            {"txtComments", "All good"}, {"chkStatus", "on"}})
        Assert.Contains("ShowSuccess();", html)

        Dim dt As DataTable = Answers("FB0001")
        ' Only row 0 was changed, so rows 1 and 2 keep their sample ranks, 2 and 3.
        Assert.Equal({5, 2, 3}, dt.AsEnumerable().Select(Function(r) CInt(r("pfb_value"))))
        Assert.Equal("Very quick", dt.Rows(0)("pfb_remarks"))
        ' Row 1 was unticked and row 2 left alone, so both read N.
        Assert.Equal({"Y", "N", "N"}, dt.AsEnumerable().Select(Function(r) r("pfb_actionreq").ToString()))
        Assert.Equal("All good", FeedBack("FB0001")("fbc_comment"))
        Assert.Equal("Y", FeedBack("FB0001")("pfb_verified"))
        ' (5 + 2 + 3) / (3 answers x 5 ranks) x 100
        Assert.Contains("<span id=""lblPSI"">67 %</span>", browser.Open(Site.InPatient & "&screen=ActionList"))
    End Sub

    <Fact>
    Public Sub VerifyingWithNothingAnsweredIsRefused()
        Site.Reset()
        ' Unticks the ticked rank of each of the three rows, which leaves every question
        ' unanswered while the status box is still ticked.
        Dim html As String = Site.SignedIn("U1").Click(Site.InPatient, "btnSave", New Dictionary(Of String, String) From {
            {Site.Row(0, "chk4"), Nothing}, {Site.Row(1, "chk2"), Nothing}, {Site.Row(2, "chk3"), Nothing},
            {"txtComments", "Nothing"}, {"chkStatus", "on"}})
        Assert.Contains("ShowError('Warning','Please answer the question.');", html)
        ' The refusal writes nothing: the ranks, the verified flag and the sample comment are all
        ' unchanged.
        Assert.Equal({4, 2, 3}, Answers("FB0001").AsEnumerable().Select(Function(r) CInt(r("pfb_value"))))
        Assert.Equal("N", FeedBack("FB0001")("pfb_verified"))
        Assert.Equal("Stay was comfortable", FeedBack("FB0001")("fbc_comment"))
    End Sub

    <Fact>
    Public Sub UnVerifyIsSaved()
        ' The extra statement runs after the sample load, so FB0001 starts out verified.
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y' WHERE pfb_slno = 'FB0001';")
        ' Only the unverify box is added to the rendered ActionList form.
        Dim html As String = Site.SignedIn("U1").Click(Site.InPatient & "&screen=ActionList", "btnSave",
            New Dictionary(Of String, String) From {{"chkUnverify", "on"}})
        Assert.Contains("ShowSuccess();", html)
        Assert.Equal("N", FeedBack("FB0001")("pfb_verified"))
    End Sub

    <Fact>
    Public Sub ActionEntryIsSaved()
        ' Marks every feedback as verified and flags option O1, row 0, as needing action.
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y'; UPDATE pfeedbackdetl SET pfb_actionreq = 'Y' WHERE pfop_slno = 'O1';")
        ' The same query serves both posts and the final page load.
        Dim query As String = Site.InPatient & "&verify=ok&screen=ActionList"
        Dim browser As Site = Site.SignedIn("U1")
        ' The first post only fills in the action texts, so row 0 stays open (N) and the header
        ' stays verified.
        browser.Click(query, "btnSave", New Dictionary(Of String, String) From {
            {Site.Row(0, "txtAction"), "Nurse call bells checked"}, {Site.Row(1, "txtAction"), "Pharmacist to explain"}})
        Dim dt As DataTable = Answers("FB0001")
        Assert.Equal("Nurse call bells checked", dt.Rows(0)("pfb_actions"))
        Assert.Equal("N", dt.Rows(0)("pfb_action_status"))
        Assert.Equal("Pharmacist to explain", dt.Rows(1)("pfb_actions"))
        Assert.Equal("Y", FeedBack("FB0001")("pfb_verified"))

        ' Ticking completion closes the actions on both rows and stamps them with the signed-in
        ' user, U1.
        Dim html As String = browser.Click(query, "btnSave", New Dictionary(Of String, String) From {{"chkActionComplete", "on"}})
        Assert.Contains("ShowSuccess();", html)
        dt = Answers("FB0001")
        Assert.Equal({"Y", "Y"}, {dt.Rows(0)("pfb_action_status"), dt.Rows(1)("pfb_action_status")})
        Assert.Equal("U1", dt.Rows(1)("pfb_actioneduser"))
        ' Once every action is complete, the list has no rows left to show.
        Assert.Contains("There is no Questions answered.", browser.Open(query))
    End Sub

    <Fact>
    Public Sub SaveAndPrintSavesThenPrints()
        Site.Reset()
        Dim html As String = Site.SignedIn("U1").Click(Site.InPatient, "btnSaveAndPrint", New Dictionary(Of String, String) From {
            {Site.Row(1, "txtAction"), "Pharmacist to explain"}, {"txtComments", "Printed"}})
        ' The response saves first, then its script clicks the print button.
        Assert.Contains("$('#btnPrint').click();", html)
        Assert.Equal("Pharmacist to explain", Answers("FB0001").Rows(1)("pfb_actions"))
        Assert.Equal("Printed", FeedBack("FB0001")("fbc_comment"))
    End Sub

    <Fact>
    Public Sub OnlyListedOptionsChangeAndActionsLandOnTheirRows()
        Site.Reset()
        Dim bll As New PatientFeedBackBLL
        ' The listitems entries pair up in order with FeedBackList: the first answer goes to O3
        ' and the second to O2.
        Dim dto As New PFeedBackDto With {.FeedBackSlNo = "FB0001", .listitems = "O3,O2", .PSI = 50, .Comments = "c"}
        dto.FeedBackList = New List(Of PFeedBackDetlDto) From {
            New PFeedBackDetlDto With {.AnswerValue = 1, .Remarks = "r3", .ActionReq = "Y", .GroupId = "G2", .SubGroupId = "S2"},
            New PFeedBackDetlDto With {.AnswerValue = -1, .Remarks = "r2", .ActionReq = "N", .GroupId = "G1", .SubGroupId = "S1"}}
        bll.InsertFeedBackDetails(dto)
        ' The entry with order 2 lands on O2's row; the one with order 0 changes no row.
        dto.FeedBackList = New List(Of PFeedBackDetlDto) From {
            New PFeedBackDetlDto With {.FeedBackOrder = 0, .Action = "ignored"},
            New PFeedBackDetlDto With {.FeedBackOrder = 2, .Action = "a2", .ActionStatus = True, .ActionedUser = "U1"}}
        bll.UpdateFeedBackDetails(dto)

        Dim dt As DataTable = Answers("FB0001")
        ' O1 is not listed, so it keeps its sample rank 4, and -1 is stored as given.
        Assert.Equal({4, -1, 1}, dt.AsEnumerable().Select(Function(r) CInt(r("pfb_value"))))
        ' O1 keeps its sample remark.
        Assert.Equal({"Quick response", "r2", "r3"}, dt.AsEnumerable().Select(Function(r) r("pfb_remarks").ToString()))
        Assert.Equal({"", "a2", ""}, dt.AsEnumerable().Select(Function(r) r("pfb_actions").ToString()))
        Assert.Equal({"N", "Y", "N"}, dt.AsEnumerable().Select(Function(r) r("pfb_action_status").ToString()))
        ' The psi stored is the dto's value, 50, as passed in.
        Assert.Equal(50D, FeedBack("FB0001")("psi"))
    End Sub
End Class
