Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Opening a feedback: PatientFeedBackBLL's read side through the page
''' </summary>
Public Class OpenFeedBackTests
    ''' <summary>
    ''' Reads the value attribute of the element with the given id, the form in which the page shows
    ''' most header fields.
    ''' </summary>
    Private Shared Function Value(ByVal html As String, ByVal id As String) As String
        Return Site.Attr(Site.Tag(html, id), "value")
    End Function

    <Fact>
    Public Sub InPatientFeedBackOpens()
        ' Other tests pass SQL to Reset that changes feedback rows, so calling it with no argument
        ' puts back the unchanged seed data this test expects.
        Site.Reset()
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Equal("IP0001", Value(html, "txtIpNo"))
        Assert.Equal("Male", Value(html, "txtGender"))
        ' Only the years-months-days shape is checked, not the numbers.
        Assert.Matches("^\d+Y \d+M \d+D$", Value(html, "txtAge0"))
        Assert.Equal("204/B", Value(html, "txtRoom"))
        Assert.Equal("01/12/2026", Value(html, "txtAdmnDate"))
        Assert.Equal("Dr. Anita Rao", Value(html, "txtDoctor"))
        ' The row 0 answer is rank 4, so its label shows the value 4, chk4 is checked and chk5 is
        ' not.
        Assert.Contains("Very Good<span class='RankValue'>4</span>", html)
        Assert.Contains("Medicines were explained", html)
        Assert.Contains("checked", Site.RowTag(html, 0, "chk4"))
        Assert.DoesNotContain("checked", Site.RowTag(html, 0, "chk5"))
        ' An empty RowTag result means the element is absent. Row 0 has no action box, while row 1
        ' is the answer marked as needing action (see the O2 row in AnswerRightsAndStatusColumns).
        Assert.Equal("", Site.RowTag(html, 0, "txtAction"))
        Assert.NotEqual("", Site.RowTag(html, 1, "txtAction"))
        Assert.Contains("Stay was comfortable</textarea>", html)
        Assert.Contains("<span id=""lblPSI"">60 %</span>", html)
        Assert.Contains("FeedBack Verification Form", html)
    End Sub

    <Fact>
    Public Sub OutPatientFeedBackOpens()
        Site.Reset()
        Dim html As String = Site.SignedIn("U1").Open(Site.OutPatient)
        ' An out-patient feedback renders no in-patient table, and the OP fields are filled in its
        ' place.
        Assert.Equal("", Site.Tag(html, "tblIp"))
        Assert.Equal("Meena Joseph", Value(html, "txtOpPtName"))
        Assert.Equal("OPD Room 3", Value(html, "txtOpConsRoom"))
        Assert.Equal("10/12/2026", Value(html, "txtOpConsDate"))
        Assert.Equal("Thomas Joseph", Value(html, "txtopNOK"))
        Assert.Contains("Waiting area was clean", html)
    End Sub

    <Fact>
    Public Sub UnknownFeedBackHasNoQuestions()
        Dim browser As Site = Site.SignedIn("U1")
        ' An unknown serial and a blank serial both end in the no-questions message rather than an
        ' error.
        Assert.Contains("There is no Questions answered.", browser.Open("pt_no=PT0001&ipNo=IP0001&fbSlNo=FB9999&fbDate=10/12/2026"))
        Assert.Contains("There is no Questions answered.", browser.Open("pt_no=PT0001&ipNo=IP0001&fbSlNo=&fbDate=10/12/2026"))
    End Sub

    <Fact>
    Public Sub ActionEntryShowsPendingActionsOfVerifiedFeedBack()
        ' With the feedback verified, verify=ok&screen=ActionList lists only answers that still
        ' need action. The promptness answer is left out, and remarks can't be edited there, but
        ' the action-complete box is shown.
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y' WHERE pfb_slno = 'FB0001';")
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient & "&verify=ok&screen=ActionList")
        Assert.Contains("Medicines were explained", html)
        Assert.DoesNotContain("Nurses answered calls promptly", html)
        Assert.Contains("disabled", Site.RowTag(html, 0, "txtRemarks"))
        Assert.NotEqual("", Site.Tag(html, "chkActionComplete"))
        Assert.Contains("FeedBacK ACTION ENTRY", html)
    End Sub

    <Fact>
    Public Sub GroupsOfOtherUsersAreReadOnly()
        ' Removing group G1 takes U1's rights over rows 0 and 1, so their answers and remarks are
        ' disabled. Row 2 can still be answered but its action-required box is locked, and so is
        ' the comments field.
        Site.Reset("DELETE FROM pfusergroup WHERE gr_code = 'G1';")
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Contains("disabled", Site.RowTag(html, 0, "chk4"))
        Assert.Contains("disabled", Site.RowTag(html, 1, "txtRemarks"))
        Assert.DoesNotContain("disabled", Site.RowTag(html, 2, "chk3"))
        Assert.Contains("disabled", Site.RowTag(html, 2, "chkActionReq"))
        Assert.Contains("disabled", Site.Tag(html, "txtComments"))
    End Sub

    <Fact>
    Public Sub VerifiedFeedBackIsLockedOutsideTheActionList()
        ' Outside the action list, a verified feedback disables its answer boxes. The buttons are
        ' disabled by emitted ready scripts, which are matched character for character, so any
        ' change to the emitted whitespace breaks these asserts.
        Site.Reset("UPDATE pfeedback SET pfb_verified = 'Y' WHERE pfb_slno = 'FB0001';")
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Contains("disabled", Site.RowTag(html, 0, "chk4"))
        Assert.Contains("disabled", Site.RowTag(html, 0, "chkActionReq"))
        Assert.Contains("$(document).ready(function() {   $('#btnSave').prop('disabled',true);});", html)
        Assert.Contains("$(document).ready(function() {   $('#btnPrint').prop('disabled',true);});", html)
        Assert.Contains("$(document).ready(function() {   $('#btnSaveAndPrint').prop('disabled',true);});", html)
    End Sub

    <Fact>
    Public Sub ClosedOrCancelledFeedBackCannotBeSaved()
        ' A cancelled feedback gets the same save-button lock as a closed one.
        Site.Reset("UPDATE pfeedback SET pfb_canceled = 'Y' WHERE pfb_slno = 'FB0001';")
        Dim html As String = Site.SignedIn("U1").Open(Site.InPatient)
        Assert.Contains("$('#btnSave').prop('disabled',true);", html)
        Assert.Contains("$('#btnSaveAndPrint').prop('disabled',true);", html)
        Dim bll As New PatientFeedBackBLL
        ' GetFeedBackCount takes a raw WHERE clause and returns the count as a string. FB0002 is
        ' neither closed nor cancelled, so it gives "0".
        Assert.Equal("1", bll.GetFeedBackCount(" WHERE PFB_SLNO='FB0001' AND (PFB_CLOSED='Y' OR PFB_CANCELED='Y') "))
        Assert.Equal("0", bll.GetFeedBackCount(" WHERE PFB_SLNO='FB0002' AND (PFB_CLOSED='Y' OR PFB_CANCELED='Y') "))
    End Sub

    <Fact>
    Public Sub HideRankAndHideActionHideTheirColumns()
        Site.Reset()
        Dim browser As Site = Site.SignedIn("U1")
        ' HideRank=T drops the rank checkboxes and DivRank. HideAction=T drops the action box and
        ' echoes T into hdnHideAction.
        Dim html As String = browser.Open(Site.InPatient & "&HideRank=T")
        Assert.Equal("", Site.RowTag(html, 0, "chk4"))
        Assert.Equal("", Site.Tag(html, "DivRank"))
        html = browser.Open(Site.InPatient & "&HideAction=T")
        Assert.Equal("", Site.RowTag(html, 1, "txtAction"))
        Assert.Equal("T", Site.Attr(Site.Tag(html, "hdnHideAction"), "value"))
    End Sub

    <Fact>
    Public Sub InPatientsAreThoseInHospitalOnTheDate()
        ' All discharges are set to 12 Dec, and the admission is 1 Dec (shown day-first as
        ' 01/12/2026; the VB literals are month-first). So a patient counts on 1 and 12 Dec
        ' inclusive but not on 30 Nov or 13 Dec.
        Site.Reset("UPDATE ipadmiss SET ipd_disc = '2026-12-12';")
        Dim bll As New PatientFeedBackBLL
        Assert.Equal(0, bll.GetInPatientListFrontDesk(#11/30/2026#, "").Rows.Count)
        Assert.Equal(1, bll.GetInPatientListFrontDesk(#12/1/2026#, "").Rows.Count)
        Assert.Equal(1, bll.GetInPatientListFrontDesk(#12/12/2026#, "").Rows.Count)
        Assert.Equal(0, bll.GetInPatientListFrontDesk(#12/13/2026#, "").Rows.Count)
        ' The second argument is appended SQL. The one in-house patient is not IP0002, so the
        ' filter leaves no rows.
        Assert.Equal(0, bll.GetInPatientListFrontDesk(#12/10/2026#, "and IPADMISS.IP_NO='IP0002'").Rows.Count)
    End Sub

    <Fact>
    Public Sub AnswerRightsAndStatusColumns()
        ' O3's value is set to 0 and G2 is removed from U1. That gives row 2 an A0 flag and takes
        ' away U1's rights over it, which shows O3 belongs to G2.
        Site.Reset("UPDATE pfeedbackdetl SET pfb_value = 0 WHERE pfop_slno = 'O3'; DELETE FROM pfusergroup WHERE gr_code = 'G2';")
        Dim bll As New PatientFeedBackBLL
        Dim dt As DataTable = bll.GetFeedBack("AND B.PFB_SLNO='FB0001'", "U1", "I")
        Assert.Equal({"O1", "O2", "O3"}, dt.AsEnumerable().Select(Function(r) r("PFOP_SLNO").ToString()))
        ' The columns A0 to A5 flag which rank was chosen as "true"/"false" strings. Row 0, with
        ' rank 4, has only A4 set.
        Assert.Equal({"false", "false", "false", "false", "true", "false"}, Enumerable.Range(0, 6).Select(Function(v) dt.Rows(0)("A" & v).ToString()))
        Assert.Equal("true", dt.Rows(2)("A0"))
        Assert.Equal({"true", "true", "false"}, dt.AsEnumerable().Select(Function(r) r("rights").ToString()))
        Assert.Equal("false", dt.Rows(0)("STATUS"))
        ' The third argument selects the patient type, and FB0001 is an in-patient feedback, so
        ' "O" returns nothing. Any always-false condition appended to the query also yields an
        ' empty table.
        Assert.Equal(0, bll.GetFeedBack("AND B.PFB_SLNO='FB0001'", "U1", "O").Rows.Count)
        Assert.Equal(0, bll.GetFeedBack("AND 'I'='K' ", "U1", "I").Rows.Count)
        ' Filtering on action required and action status 'N' leaves only O2, the row that also has
        ' the action box on the page.
        Dim actions As DataTable = bll.GetFeedBack("AND B.PFB_SLNO='FB0001' AND NVL(PFB_ACTIONREQ,'N')='Y' AND B.PFB_ACTION_STATUS='N' ", "U1", "I")
        Assert.Equal("O2", actions.Rows.Cast(Of DataRow)().Single()("PFOP_SLNO"))
        Assert.Equal("true", actions.Rows(0)("ActionReq"))
    End Sub
End Class
