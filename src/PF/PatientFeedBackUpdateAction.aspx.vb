Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI.WebControls.WebControl
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

''' <summary>
''' Shows one patient's feedback next to the patient's in-patient or out-patient details. The user
''' can set ranks, remarks, action-required flags, actions, a comment and the verified flag, and the
''' page saves them through PatientFeedBackBLL. The query-string values are copied into hidden
''' fields on the first load, so later postbacks read them from the posted form.
''' </summary>
Public Class PF_PatientFeedBackUpdateAction
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtIpNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPtNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtGender As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAge0 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRoom As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAdmnDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDiscDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDoctor As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tblIp As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpPatientId As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpPtName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpGender As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtOpAge1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpConsRoom As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpConsDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtopNOK As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label16 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOpDoctor As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tblOp As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Each of val0 to val5 holds its own number only when pfrank has a rank of that value.
    ''' loadrank fills them on the first load, and Save parses the one matching the ticked column
    ''' into AnswerValue. A ticked column whose field is empty leaves AnswerValue at its default of
    ''' 0.
    ''' </summary>
    Protected WithEvents val0 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents val1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents val2 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents val3 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents val4 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents val5 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' hdnptno, hdnIpNo, hdnFormSlNo, hdnFBSlNo and hdnFbDate carry the query-string keys pt_no,
    ''' ipNo, formSlNo, fbSlNo and fbDate. A non-empty hdnIpNo is what makes the page treat the
    ''' patient as an in-patient.
    ''' </summary>
    Protected WithEvents hdnptno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnIpNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormSlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFBSlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFbDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Receives the address of the feedback's stored file when loadGrid finds a file name; DivImage
    ''' is shown only then.
    ''' </summary>
    Protected WithEvents hdnNavigateUrl As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPatType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHideAction As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivRank As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdOptions As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents DivNoContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Y or N, taken from the feedback's PFB_VERIFIED and set by loadGrid; Checkrightsverify reads
    ''' it, so it must run after loadGrid.
    ''' </summary>
    Protected WithEvents hdnVerify As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnScreen As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivImage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnRemarks As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtComments As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkStatus As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnverify As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkActionComplete As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnSaveAndPrint As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnLoadIngredients As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblPSI As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblcapMaxCredit As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblMaxCreditLimit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These fields live for one request only, since each request builds a new page. _dt is
    ''' overwritten in turn by loadrank, loadPatientInfo and loadGrid. _pfDto is filled by Save and
    ''' then reused by the click handlers for their second save step.
    ''' </summary>
    Dim _pfBll As New PatientFeedBackBLL
    Dim _pfDto As New PFeedBackDto
    Dim _dt As New DataTable

#Region "Base Function"
    ''' <summary>
    ''' initial function to initialize Objects
    ''' and to load values into them
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'variable Declaration
        Dim objgen As New GenFunction
        ' Redirects a browser that has not signed in and ends the response, so nothing below runs
        ' for it.
        objgen.CheckSession()
        grdOptions.Focus()
        'after post back
        If IsPostBack = False Then

            ' Copied only on the first load; on postbacks the hidden fields return their posted
            ' values, so the handlers read those rather than the query string.
            hdnptno.Value = Request("pt_no")
            hdnIpNo.Value = Request("ipNo")
            hdnFormSlNo.Value = Request("formSlNo")
            hdnFBSlNo.Value = Request("fbSlNo")
            hdnFbDate.Value = Request("fbDate")
            hdnHideAction.Value = Request("HideAction")
            hdnType.Value = "WithAction"
            hdnScreen.Value = Request("screen")
            DivNoContent.Visible = False
            ' The order matters. loadrank fills val0 to val5 and the rank legend, and
            ' loadPatientInfo fills the patient header. loadGrid binds the answers and sets
            ' hdnVerify, which Checkrightsverify then uses to decide which verify boxes to show.
            ' The Boolean results of these calls are ignored here.
            loadrank()
            loadPatientInfo()
            loadGrid()
            ' Both scripts are wrapped to run on document ready, after the markup they target
            ' exists.
            RunScript("$('#MaxLimitDiv').addClass('MaxLimit');", True)
            RunScript("$('#MaxLimitDiv').effect('pulsate',3000);", True)
            Checkrightsverify()

            ' verify=ok opens the page for completing actions: the verify boxes that
            ' Checkrightsverify may just have shown are hidden again and chkActionComplete is
            ' offered. Any other value keeps the verify boxes and retitles the page.
            If Request("verify") = "ok" Then
                chkStatus.Visible = False
                chkUnverify.Visible = False
                chkActionComplete.Visible = True
            Else
                divTitle.InnerHtml = "FeedBack Verification Form"
                chkActionComplete.Visible = False
            End If
            SetPager()
        End If
        ' Registered on every request, postbacks included, so the client-side visibleaction
        ' function runs after each round trip.
        RunScript("visibleaction();", True)
    End Sub
#End Region
#Region "Supporting Function"
    ''' <summary>
    ''' Load Ranking Records
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function loadrank() As Boolean
        ' Builds the rank legend from all ranks, highest value first as GetRanks orders them,
        ' using column 1 (the description, put in proper case) and column 3 (the value). For ranks
        ' GOOD with value 4 and POOR with value 1, the result is the Rank caption followed by Good
        ' with a RankValue span of 4, then a space, then Poor with 1.
        Try
            'variable Declaration
            Dim str As String = ""
            Dim i As Integer = 0
            str = "<span class='RankCss'>Rank </span>"
            _dt = _pfBll.GetRanks("")

            If _dt.Rows.Count > 0 And IsNothing(_dt) = False Then
                For i = 0 To _dt.Rows.Count - 1
                    ' An unchanged caption means no rank has been added yet, so the first entry
                    ' gets no leading space.
                    If str = "<span class='RankCss'>Rank </span>" Then
                        str = str & StrConv(_dt.Rows(i).Item(1).ToString(), VbStrConv.ProperCase) & _
                        "<span class='RankValue'>" & _dt.Rows(i).Item(3).ToString() & "</span> "
                    Else
                        str = str & " " & StrConv(_dt.Rows(i).Item(1).ToString(), VbStrConv.ProperCase) & _
                       "<span class='RankValue'>" & _dt.Rows(i).Item(3).ToString() & "</span> "
                    End If

                Next
                ' Sorts ascending by value. A rank whose value is 0 to 5 writes that same number
                ' into the matching hidden field; values outside that range fill none, and fields
                ' for absent values keep what they held.
                For Each ro As DataRow In _dt.Select("", "PFN_VALUE")

                    If ro("PFN_VALUE").ToString() = "0" Then
                        val0.Value = 0
                    End If
                    If ro("PFN_VALUE").ToString() = "1" Then
                        val1.Value = 1
                    End If
                    If ro("PFN_VALUE").ToString() = "2" Then
                        val2.Value = 2
                    End If
                    If ro("PFN_VALUE").ToString() = "3" Then
                        val3.Value = 3
                    End If
                    If ro("PFN_VALUE").ToString() = "4" Then
                        val4.Value = 4
                    End If
                    If ro("PFN_VALUE").ToString() = "5" Then
                        val5.Value = 5
                    End If
                Next
                DivRank.InnerHtml = str
            End If
        Catch ex As Exception
            ' Logs the failure with the method name and request URL, then shows an error dialog;
            ' the page goes on loading with whatever was set before the failure.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Ranks.');", False)
            RunScript("visibleaction();", True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Load Patient Information table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function loadPatientInfo() As Boolean
        Try
            'variable Declaration
            Dim objgen As New GenFunction
            Dim dtDate As Date
            ' The feedback date is expected as dd/MM/yyyy. Text in any other form leaves dtDate at
            ' the default Date value, which then drives both patient queries.
            objgen.ConvertToDate(hdnFbDate.Value, dtDate, "dd/MM/yyyy")
            ' Which table is shown depends only on whether an IP number came with the request, not
            ' on what the queries find.
            If (hdnIpNo.Value <> "") Then
                hdnPatType.Value = "I"
                tblIp.Visible = True
                tblOp.Visible = False
                ' Single quotes are doubled so each value stays inside its SQL string literal; for
                ' example, A'1 becomes 'A''1'. The BLL also limits the admissions to those
                ' spanning dtDate.
                _dt = _pfBll.GetInPatientListFrontDesk(dtDate, "and IPADMISS.IP_NO='" & hdnIpNo.Value.Replace("'", "''") & "' AND patient.pt_no='" & hdnptno.Value.Replace("'", "''") & "'")
                If _dt.Rows.Count > 0 And IsNothing(_dt) = False Then
                    txtAdmnDate.Value = _dt.Rows(0)("AdmitDate").ToString()
                    ' Builds text such as 34Y 2M 5D from the year, month and day parts of the age
                    ' the query computes at dtDate.
                    txtAge0.Value = _dt.Rows(0)("PTN_YEARAGE").ToString() + "Y " + _dt.Rows(0)("PTN_MONTHAGE").ToString() + "M " + _dt.Rows(0)("PTN_DAYAGE").ToString() + "D"
                    txtDiscDate.Value = _dt.Rows(0)("DischargeDate").ToString()
                    txtDoctor.Value = _dt.Rows(0)("DoctorName").ToString()
                    txtGender.Value = _dt.Rows(0)("PTC_SEX").ToString()
                    txtPtName.Value = _dt.Rows(0)("PatientName").ToString()
                    txtIpNo.Value = _dt.Rows(0)("ip_no").ToString()
                    txtPtNo.Value = _dt.Rows(0)("pt_no").ToString()
                    txtRoom.Value = _dt.Rows(0)("BedNo").ToString()
                End If
            Else
                tblIp.Visible = False
                tblOp.Visible = True
                ' The extra visit-date test repeats the date match that GetOutPatientList already
                ' makes with its parameter, here written as invariant dd/MM/yyyy text that TO_DATE
                ' reads back. The patient number is quoted as for in-patients.
                _dt = _pfBll.GetOutPatientList(dtDate, " AND patient.pt_no='" & hdnptno.Value.Replace("'", "''") & "' AND visitdetl.VSD_DATE=TO_DATE ('" & dtDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 'dd/MM/yyyy') ")
                If _dt.Rows.Count > 0 And IsNothing(_dt) = False Then
                    hdnPatType.Value = "O"
                    txtOpConsDate.Value = _dt.Rows(0)("VSD_DATE").ToString()
                    txtOpAge1.Value = _dt.Rows(0)("PTN_YEARAGE").ToString() + "Y " + _dt.Rows(0)("PTN_MONTHAGE").ToString() + "M " + _dt.Rows(0)("PTN_DAYAGE").ToString() + "D"
                    txtOpDoctor.Value = _dt.Rows(0)("DoctorName").ToString()
                    txtOpGender.Value = _dt.Rows(0)("PTC_SEX").ToString()
                    txtOpPtName.Value = _dt.Rows(0)("PatientName").ToString()
                    txtOpPatientId.Value = _dt.Rows(0)("pt_no").ToString()
                    txtOpConsRoom.Value = _dt.Rows(0)("CRC_DESC").ToString()
                    txtopNOK.Value = _dt.Rows(0)("VSC_CONTACTPERSON").ToString()
                End If
            End If

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Patient Information.');", False)
            RunScript("visibleaction();", True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Initializes the grid
    ''' to display the data
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function loadGrid() As Boolean
        ' The settings are read before the Try, so a failure here is not caught by this method's
        ' handler and reaches Page_Load.
        Dim sethosp As New HospitalSettingsDto
        Dim setBll As New SettingsBLL
        sethosp = setBll.GetHospitalSettings
        Try
            'variable Declaration
            Dim Patienttype As String = ""
            ' The patient type selects which options GetFeedBack returns, through their PFC_TYPE.
            If (hdnIpNo.Value <> "") Then
                Patienttype = "I"
            Else
                Patienttype = "O"
            End If
            If Request("verify") = "ok" Then

                ' In action mode, only this feedback's answers that are flagged as needing action
                ' and whose action status is still N are fetched.
                _dt = _pfBll.GetFeedBack("AND B.PFB_SLNO='" & hdnFBSlNo.Value.Replace("'", "''") & "' AND NVL(PFB_ACTIONREQ,'N')='Y' AND B.PFB_ACTION_STATUS='N' ", Session("UserCode"), Patienttype)
                Dim fdBckstatus As New DataTable
                ' The always-false condition returns no rows but the same columns, giving an empty
                ' table of the right shape for ImportRow. Only rows whose feedback is verified are
                ' copied in. Since STATUS comes from the one feedback row, either all rows are
                ' kept or none.
                fdBckstatus = _pfBll.GetFeedBack("AND 'I'='K' ", Session("UserCode"), Patienttype)
                For status As Integer = 0 To _dt.Rows.Count - 1
                    If _dt.Rows(status)("STATUS") = "true" Then
                        fdBckstatus.ImportRow(_dt.Rows(status))
                    End If
                Next
                _dt = fdBckstatus
            Else
                _dt = _pfBll.GetFeedBack("AND B.PFB_SLNO='" & hdnFBSlNo.Value.Replace("'", "''") & "'", Session("UserCode"), Patienttype)
            End If
            If _dt.Rows.Count > 0 And IsNothing(_dt) = False Then
                ' Blanks repeated group captions so each group's name shows once: each row with a
                ' caption clears that caption on every other row. Rows come in PFN_ORDER, so the
                ' earliest row keeps it; for example, groups A, A, B, A become A, blank, B, blank.
                ' The Int16 counters limit these loops to 32,767 rows.
                For rw1 As Int16 = 0 To (_dt.Rows.Count - 1)

                    For rw As Int16 = 0 To (_dt.Rows.Count - 1)
                        If rw1 <> rw Then
                            If (_dt.Rows(rw1)("GRC_DESC").ToString() <> "") Then
                                If (_dt.Rows(rw1)("GRC_DESC").ToString() = _dt.Rows(rw)("GRC_DESC").ToString()) Then
                                    _dt.Rows(rw)("GRC_DESC") = ""
                                End If
                            End If
                        End If
                    Next


                Next
                ' The same pass for sub-group captions, done independently of the groups, so a
                ' sub-group name repeated under another group is also blanked.
                For r1 As Int16 = 0 To (_dt.Rows.Count - 1)

                    For r As Int16 = 0 To (_dt.Rows.Count - 1)
                        If r1 <> r Then
                            If (_dt.Rows(r1)("SGC_DESC").ToString() <> "") Then
                                If (_dt.Rows(r1)("SGC_DESC").ToString() = _dt.Rows(r)("SGC_DESC").ToString()) Then
                                    _dt.Rows(r)("SGC_DESC") = ""
                                End If
                            End If
                        End If
                    Next


                Next
                ' Bound after the blanking so the grid shows the shortened captions; DataBound and
                ' RowDataBound fire during this call.
                grdOptions.DataSource = _dt
                grdOptions.DataBind()
                Dim _dtab As New DataTable
                ' Grid columns 4 to 9 hold ranks 5 down to 0; for example, rank value 3 maps to
                ' column 6. Only columns whose rank exists in pfrank are made visible here, and
                ' the others keep the visibility set in the grid's markup. RowDataBound's HideRank
                ' hides these same cell positions.
                Dim rank0, rank1, rank2, rank3, rank4, rank5 As Integer
                rank5 = 4
                rank4 = 5
                rank3 = 6
                rank2 = 7
                rank1 = 8
                rank0 = 9
                _dtab = _pfBll.GetRanks("")
                For Each ro As DataRow In _dtab.Select("", "PFN_VALUE")
                    If ro("PFN_VALUE").ToString() = "0" Then
                        grdOptions.Columns(rank0).Visible = True
                    End If
                    If ro("PFN_VALUE").ToString() = "1" Then
                        grdOptions.Columns(rank1).Visible = True
                    End If
                    If ro("PFN_VALUE").ToString() = "2" Then
                        grdOptions.Columns(rank2).Visible = True
                    End If
                    If ro("PFN_VALUE").ToString() = "3" Then
                        grdOptions.Columns(rank3).Visible = True
                    End If
                    If ro("PFN_VALUE").ToString() = "4" Then
                        grdOptions.Columns(rank4).Visible = True
                    End If
                    If ro("PFN_VALUE").ToString() = "5" Then
                        grdOptions.Columns(rank5).Visible = True
                    End If
                Next
                'Remarks btndisable
                If Not IsNothing(Request("verify")) Then
                    If Request("verify") = "ok" Then
                        For textr As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(textr).FindControl("txtRemarks"), TextBox).Enabled = False
                        Next
                    End If
                End If
                ' The feedback's own columns repeat on every row, so the first row supplies them.
                txtComments.Text = _dt.Rows(0)("FBC_COMMENT").ToString()
                If Not IsDBNull(_dt.Rows(0)("FTP_FBFILENAME")) Then
                    hdnNavigateUrl.Value = sethosp.WebImagePath & "/PatientDocs/" & hdnptno.Value & "/PatientFeedbacks/" & _dt.Rows(0)("FTP_FBFILENAME").ToString()
                    DivImage.Visible = True
                Else
                    DivImage.Visible = False
                End If
                If Not IsDBNull(_dt.Rows(0)("PSI")) Then
                    ' PSI is shown as a whole percentage. Math.Round rounds halves to even, so
                    ' 66.67 shows as 67 % and 66.5 as 66 %.
                    lblPSI.Text = Math.Round(Double.Parse(_dt.Rows(0)("PSI").ToString()), 0) & " %"
                End If
                If _dt.Rows.Count > 0 Then

                    ' Rights come from the first row only, that is, from whether the user belongs
                    ' to the first option's group. Without them, the comment box and every row's
                    ' action-required box are locked.
                    If _dt.Rows(0)("rights").ToString() = "true" Then
                        chkStatus.Visible = True
                        txtComments.Enabled = True
                    Else
                        chkStatus.Visible = False
                        txtComments.Enabled = False
                        For checkActionReq As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(checkActionReq).FindControl("chkActionReq"), CheckBox).Enabled = False
                        Next
                    End If
                    If _dt.Rows(0)("PFB_VERIFIED").ToString() = "Y" Then
                        hdnVerify.Value = "Y"
                        chkStatus.Checked = True
                    Else
                        hdnVerify.Value = "N"
                        chkStatus.Checked = False
                    End If
                    ' A feedback that is closed or cancelled can only be printed; otherwise all
                    ' three buttons are enabled. These scripts change the buttons in the browser
                    ' only, and they run on document ready.
                    Dim closedOrCancelledCount As String = _pfBll.GetFeedBackCount(" WHERE PFB_SLNO='" & hdnFBSlNo.Value.Replace("'", "''") & "' AND (PFB_CLOSED='Y' OR PFB_CANCELED='Y') ")
                    If closedOrCancelledCount = "0" Then
                        RunScript("$('#btnSave').prop('disabled',false);", True)
                        RunScript("$('#btnPrint').prop('disabled',false);", True)
                        RunScript("$('#btnSaveAndPrint').prop('disabled',false);", True)
                    Else
                        RunScript("$('#btnSave').prop('disabled',true);", True)
                        RunScript("$('#btnPrint').prop('disabled',false);", True)
                        RunScript("$('#btnSaveAndPrint').prop('disabled',true);", True)
                    End If

                    ' These scripts are registered after the ones above, so they win: a verified
                    ' feedback opened from any screen but ActionList gets all three buttons
                    ' disabled. Every row's remarks, action-required and rank boxes are also
                    ' locked on the server.
                    If hdnVerify.Value = "Y" And (Not hdnScreen.Value = "ActionList") Then

                        RunScript("$('#btnSave').prop('disabled',true);", True)
                        RunScript("$('#btnPrint').prop('disabled',true);", True)
                        RunScript("$('#btnSaveAndPrint').prop('disabled',true);", True)

                        For textt As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(textt).FindControl("txtRemarks"), TextBox).Enabled = False
                        Next

                        For chk As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk).FindControl("chkActionReq"), CheckBox).Enabled = False
                        Next
                        For chk5 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk5).FindControl("chk5"), CheckBox).Enabled = False
                        Next
                        For chk4 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk4).FindControl("chk4"), CheckBox).Enabled = False
                        Next
                        For chk3 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk3).FindControl("chk3"), CheckBox).Enabled = False
                        Next
                        For chk2 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk2).FindControl("chk2"), CheckBox).Enabled = False
                        Next
                        For chk1 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk1).FindControl("chk1"), CheckBox).Enabled = False
                        Next
                        For chk0 As Integer = 0 To (grdOptions.Rows.Count - 1)
                            CType(grdOptions.Rows(chk0).FindControl("chk0"), CheckBox).Enabled = False
                        Next
                    Else
                        ' Otherwise only the server-side Enabled state of the two save buttons is
                        ' set; their browser-side state still follows the closed-or-cancelled
                        ' scripts.
                        btnSave.Enabled = True
                        btnSaveAndPrint.Enabled = True
                    End If
                End If
            Else
                ' Shown when the query returns no rows, which includes action mode when the
                ' feedback is not verified or nothing awaits action.
                DivNoContent.Visible = True
                DivNoContent.InnerHtml = "<br /><div class='cssNoContent'>There is no Questions answered.</div>"
            End If

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Load Options.');", False)
            RunScript("visibleaction();", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' to run java Script
    ''' </summary>
    ''' <param name="Script"></param>
    ''' <param name="addScriptTag"></param>
    ''' <remarks></remarks>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        ' addScriptTag here wraps the script in a document-ready handler; the script tags
        ' themselves are always added, through the last argument of RegisterClientScriptBlock.
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        Dim ScriptKey As String
        ' Blocks registered under the same type and key are emitted only once. The key therefore
        ' joins the current second with the next Rnd value, keeping apart several scripts
        ' registered within the same second.
        ScriptKey = DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500))
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), ScriptKey, Script, True)
    End Sub

    'to save the details
    Public Function Save() As Boolean
        'variable Declaration
        Dim p As Integer = 0
        Dim pfDetList As New List(Of PFeedBackDetlDto)
        Dim pfdetdto As PFeedBackDetlDto
        Dim objGen As New GenFunction
        Dim cnt As Integer = 0
        Dim valuesum As Int64 = 0
        Dim PSI As Double = 0
        Dim PsiStatus As Boolean
        Dim pfSlno As String = ""
        Dim cbk As CheckBox
        Dim rankcount As Integer
        Try
            _pfDto.FeedBackSlNo = hdnFBSlNo.Value


            If grdOptions.Rows.Count > 0 Then
                For p = 0 To (grdOptions.Rows.Count - 1)

                    Dim txt As TextBox = CType(grdOptions.Rows(p).FindControl("txtRemarks"), TextBox)

                    Dim chk0 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk0"), CheckBox)

                    Dim chk1 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk1"), CheckBox)

                    Dim chk2 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk2"), CheckBox)

                    Dim chk3 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk3"), CheckBox)

                    Dim chk4 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk4"), CheckBox)

                    Dim chk5 As CheckBox = CType(grdOptions.Rows(p).FindControl("chk5"), CheckBox)

                    cbk = CType(grdOptions.Rows(p).FindControl("chkActionReq"), CheckBox)


                    pfdetdto = New PFeedBackDetlDto
                    If cbk.Checked = True Then
                        pfdetdto.ActionReq = "Y"
                    Else
                        pfdetdto.ActionReq = "N"
                    End If
                    ' Only the first ticked box counts, checked from chk0 upward, so ticking both
                    ' chk1 and chk4 stores value 1.
                    If chk0.Checked = True Then
                        If Not val0.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val0.Value)
                        End If

                    ElseIf chk1.Checked = True Then
                        If Not val1.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val1.Value)
                        End If

                    ElseIf chk2.Checked = True Then
                        If Not val2.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val2.Value)
                        End If
                    ElseIf chk3.Checked = True Then
                        If Not val3.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val3.Value)
                        End If
                    ElseIf chk4.Checked = True Then
                        If Not val4.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val4.Value)
                        End If
                    ElseIf chk5.Checked = True Then
                        If Not val5.Value = "" Then
                            pfdetdto.AnswerValue = Int64.Parse(val5.Value)
                        End If
                    Else
                        pfdetdto.AnswerValue = -1
                    End If


                    ' Values(1) goes both into OptionSlNo and into listitems, in row order.
                    ' Position k in listitems therefore matches grid row k+1, which
                    ' UpdateFeedBackDetails relies on through FeedBackOrder.
                    pfdetdto.OptionSlNo = grdOptions.DataKeys(p).Values(1).ToString()
                    If Trim(pfSlno) <> "" Then
                        pfSlno = pfSlno + "," + grdOptions.DataKeys(p).Values(1).ToString()
                    Else
                        pfSlno = pfSlno + grdOptions.DataKeys(p).Values(1).ToString()
                    End If

                    ' Reassigned on every row; after the loop it holds the full list, for example
                    ' 12,15,18 for three rows.
                    _pfDto.listitems = pfSlno

                    pfdetdto.GroupId = grdOptions.DataKeys(p).Values(2).ToString()
                    pfdetdto.SubGroupId = grdOptions.DataKeys(p).Values(3).ToString()

                    pfdetdto.Remarks = txt.Text.Trim()
                    _pfDto.CancelledStatus = False
                    pfDetList.Add(pfdetdto)
                    _pfDto.FeedBackList = pfDetList


                    ' Unanswered rows, valued -1, are left out of both the count and the sum.
                    If pfdetdto.AnswerValue >= 0 Then
                        cnt = cnt + 1
                        valuesum = valuesum + pfdetdto.AnswerValue
                    End If
                Next
                If cnt > 0 Then
                    rankcount = _pfBll.GetRanksCnt()
                    ' PSI is the answered total as a percentage of count times rank count. For
                    ' example, values 4, 3 and 5 with six ranks give 12 / (3 × 6) × 100 = 66.67.
                    ' The / operator divides as Double, so an empty pfrank yields infinity here
                    ' rather than an exception.
                    PSI = (valuesum / (cnt * rankcount)) * 100
                    PsiStatus = True
                End If

                _pfDto.PSI = PSI
                If chkStatus.Checked = True Then
                    ' With the verify box ticked, the save goes on only if at least one row is
                    ' answered; without it, even a grid with no answers is saved with PSI 0.
                    Return PsiStatus
                Else
                    Return True
                End If
            Else
                Return PsiStatus
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The failure is logged here and rethrown, so the calling handler logs it again and
            ' shows its own error.
            Throw
        End Try
    End Function

#End Region
#Region "Control Sub"
    ''' <summary>
    ''' used to save 
    ''' the data to DB
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' Saves in two steps, each in its own transaction. First, InsertFeedBackDetails stores the
        ' answers and PSI built by Save. Then a second pass over the grid collects the actions for
        ' UpdateFeedBackDetails, along with the comment and verified flag. If the second step
        ' fails, the first stays committed.
        Dim i As Integer = 0
        Dim Dtl As New List(Of PFeedBackDetlDto)
        Dim ObjGen As New GenFunction
        Dim cbk As New CheckBox

        Try
            If Save() = True Then
                _pfBll.InsertFeedBackDetails(_pfDto)

            Else
                RunScript("ShowError('Warning','Please answer the question.');", False)
                Exit Sub
            End If
            ' _pfDto keeps the listitems built by Save, which UpdateFeedBackDetails needs to map
            ' each FeedBackOrder to its option; only FeedBackList is replaced below.
            _pfDto.FeedBackSlNo = hdnFBSlNo.Value()
            _pfDto.Comments = txtComments.Text()
            If grdOptions.Rows.Count > 0 Then
                For i = 0 To grdOptions.Rows.Count - 1
                    Dim pfDet As New PFeedBackDetlDto()
                    pfDet.ActionedUser = ""
                    Dim txt As TextBox = CType(grdOptions.Rows(i).FindControl("txtAction"), TextBox)
                    cbk = CType(grdOptions.Rows(i).FindControl("chkActionReq"), CheckBox)
                    ' A row's action is sent only when its box is enabled and not blank.
                    ' FeedBackOrder i + 1 points at that row's option, so actions in the first and
                    ' third rows update options(0) and options(2). Other rows keep FeedBackOrder 0
                    ' and are skipped by the update.
                    If txt.Enabled = True And Not txt.Text().Trim() = "" Then

                        pfDet.Action = txt.Text().Trim()
                        pfDet.FeedBackOrder = i + 1
                        If txt.Text <> "" Then
                            ' A ticked action-complete box marks every action sent in this save as
                            ' done by the signed-in user.
                            If chkActionComplete.Checked = True Then
                                pfDet.ActionedUser = Session("UserCode")
                                pfDet.ActionStatus = True
                            Else
                                pfDet.ActionStatus = False
                            End If
                        Else
                            pfDet.ActionStatus = False
                        End If

                    End If

                    If cbk.Checked = True Then
                        pfDet.ActionReq = "Y"
                    Else
                        pfDet.ActionReq = "N"
                    End If


                    Dtl.Add(pfDet)
                    _pfDto.FeedBackList = Dtl
                Next
                ' The unverify box is checked afterwards and overrides a ticked verify box.
                If chkStatus.Checked Then
                    _pfDto.VerifyStatus = True
                Else
                    _pfDto.VerifyStatus = False
                End If
                If chkUnverify.Checked Then
                    _pfDto.VerifyStatus = False
                End If
                _pfBll.UpdateFeedBackDetails(_pfDto)
                ' On success, the script shows the success message, closes the dialog and clicks
                ' btnShow in the parent window.
                RunScript("ShowSuccess();$('#btnDialogClose').click();window.parent.$('#btnShow').click();", False)
            End If
        Catch ex As Exception
            ObjGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Save Action for Patient Feedback.');", False)
            RunScript("visibleaction();", True)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Used to save action details and Prints 
    ''' the feedback Form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub btnSaveAndPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveAndPrint.Click
        ' Follows the same two steps as btnSave_Click, then clicks btnPrint in the browser. Unlike
        ' btnSave_Click, it adds only rows with an action to the list. If no row has one,
        ' FeedBackList keeps Save's items, whose FeedBackOrder is 0, so only the comment and
        ' verified flag are updated.
        Dim i As Integer = 0
        Dim Dtl As New List(Of PFeedBackDetlDto)
        Dim ObjGen As New GenFunction

        Try

            If Save() = True Then
                _pfBll.InsertFeedBackDetails(_pfDto)
                _pfDto.FeedBackSlNo = hdnFBSlNo.Value()
                _pfDto.Comments = txtComments.Text()
                If grdOptions.Rows.Count > 0 Then
                    For i = 0 To grdOptions.Rows.Count - 1
                        Dim pfDet As New PFeedBackDetlDto()
                        pfDet.ActionedUser = ""
                        Dim txt As TextBox = CType(grdOptions.Rows(i).FindControl("txtAction"), TextBox)

                        If txt.Enabled = True And Not txt.Text().Trim() = "" Then

                            pfDet.Action = txt.Text().Trim()
                            pfDet.FeedBackOrder = i + 1
                            If txt.Text <> "" Then
                                If chkActionComplete.Checked = True Then
                                    pfDet.ActionedUser = Session("UserCode")
                                    pfDet.ActionStatus = True
                                Else
                                    pfDet.ActionStatus = False
                                End If
                            Else
                                pfDet.ActionStatus = False
                            End If
                            Dtl.Add(pfDet)
                            _pfDto.FeedBackList = Dtl
                        End If
                    Next
                    If chkStatus.Checked Then
                        _pfDto.VerifyStatus = True
                    Else
                        _pfDto.VerifyStatus = False
                    End If
                    If chkUnverify.Checked Then
                        _pfDto.VerifyStatus = False
                    End If

                    _pfBll.UpdateFeedBackDetails(_pfDto)
                    RunScript("$('#btnPrint').click();", False)
                End If
            Else
                ' A False from Save skips both steps.
                RunScript("ShowError('Warning','Please answer the questions.');", False)
            End If

        Catch ex As Exception
            ObjGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Save Patient Feedback.');", False)
        Finally

        End Try
    End Sub
    'databound
    Protected Sub grdOptions_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdOptions.DataBound
        ' After each binding, moves the header row into the table's thead and any pager rows into
        ' thead and tfoot; UseAccessibleHeader makes header cells render as th.
        Dim gen As New GenFunction
        Try
            'using To make Header and Footer Visible
            grdOptions.UseAccessibleHeader = True
            If Not IsNothing(grdOptions.HeaderRow) Then
                grdOptions.HeaderRow.TableSection = TableRowSection.TableHeader
            End If

            If Not IsNothing(grdOptions.TopPagerRow) Then
                grdOptions.TopPagerRow.TableSection = TableRowSection.TableHeader
            End If
            If Not IsNothing(grdOptions.BottomPagerRow) Then
                grdOptions.BottomPagerRow.TableSection = TableRowSection.TableFooter
            End If
        Catch ex As Exception
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs for each row while binding. HideAction and HideRank are read from the request each time
    ''' and take effect only when they are exactly T.
    ''' </summary>
    Protected Sub grdOptions_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grdOptions.RowDataBound
        'using To make Header and Footer Visible
        If e.Row.RowType = Web.UI.WebControls.DataControlRowType.Header Then
            e.Row.TableSection = TableRowSection.TableHeader
        End If
        ''Remove Action column 
        Dim hideaction As String = "F"
        Dim hiderank As String = "F"
        If IsNothing(Request("HideAction")) = False Then
            If Request("HideAction").Length > 0 Then
                hideaction = Request("HideAction")
            End If
        End If
        If IsNothing(Request("HideRank")) = False Then
            If Request("HideRank").Length > 0 Then
                hiderank = Request("HideRank")
            End If
        End If
        If e.Row.RowType = Web.UI.WebControls.DataControlRowType.DataRow Or e.Row.RowType = Web.UI.WebControls.DataControlRowType.Header Then

            If hideaction = "T" Then
                ' Hidden in header and data rows alike, so headers stay over their cells; pager
                ' and footer rows are left as they are.
                e.Row.Cells(11).Visible = False
            End If

            If hiderank = "T" Then
                ' These are the rank columns that loadGrid shows per rank value; the rank legend
                ' is hidden with them.
                e.Row.Cells(4).Visible = False
                e.Row.Cells(5).Visible = False
                e.Row.Cells(6).Visible = False
                e.Row.Cells(7).Visible = False
                e.Row.Cells(8).Visible = False
                e.Row.Cells(9).Visible = False
                DivRank.Visible = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Decides which verify boxes the user sees, from the user's menu entries of module PF, type S
    ''' and parent MM in the signed-in hospital. Both boxes start hidden, so a user without entries
    ''' sees neither. It reads hdnVerify, so loadGrid must run first.
    ''' </summary>
    Private Sub Checkrightsverify()

        Dim dt As New DataTable


        Dim ObjBll As New MenuBLL
        Dim genFun As New GenFunction
        Try
            chkStatus.Visible = False
            chkUnverify.Visible = False

            'Fetching Verify and  Unverify rights
            dt = ObjBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "PF", "S", "MM")
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Select()
                    ' A verified feedback shows the verify box ticked and locked, and offers
                    ' unverify only with the UNVERIFY_CHECKBOX entry. An unverified feedback shows
                    ' the verify box only with the VARIFYCHECKBOXENABLED entry.
                    If hdnVerify.Value = "Y" Then
                        chkStatus.Visible = True
                        chkStatus.Enabled = False
                        If dr("CMENU_UNIQUEID") = "UNVERIFY_CHECKBOX" Then
                            chkUnverify.Visible = True
                        End If
                    Else
                        If dr("CMENU_UNIQUEID") = "VARIFYCHECKBOXENABLED" Then
                            chkStatus.Visible = True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' To set pager properties 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetPager()
        ' Repeats grdOptions_DataBound's section settings once on the first load, after loadGrid
        ' has bound the grid.
        Dim gen As New GenFunction
        Try
            'using To make Header and Footer Visible

            grdOptions.UseAccessibleHeader = True
            If Not IsNothing(grdOptions.HeaderRow) Then
                grdOptions.HeaderRow.TableSection = TableRowSection.TableHeader
            End If

            If Not IsNothing(grdOptions.TopPagerRow) Then
                grdOptions.TopPagerRow.TableSection = TableRowSection.TableHeader
            End If
            If Not IsNothing(grdOptions.BottomPagerRow) Then
                grdOptions.BottomPagerRow.TableSection = TableRowSection.TableFooter
            End If
            grdOptions.UseAccessibleHeader = True

        Catch ex As Exception
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region
End Class
