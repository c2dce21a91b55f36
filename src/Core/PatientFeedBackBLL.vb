Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Patients' feedback: ranks, the patient's details, the answers and their actions.
    ''' The filters that the screens pass are appended to the queries as they are.
    ''' </summary>
    Public Class PatientFeedBackBLL
        ''' <summary>
        ''' all ranks: code, name, colour, value
        ''' </summary>
        Public Function GetRanks(ByVal filter As String) As DataTable
            Return DBHelper.GetDataTable("SELECT PFN_CODE, PFN_DESC, PFN_COLOR, PFN_VALUE FROM pfrank WHERE 1=1 " & filter & " ORDER BY PFN_VALUE DESC")
        End Function

        Public Function GetRanksCnt() As Integer
            Return CInt(DBHelper.ExecuteScalar("SELECT COUNT(*) FROM pfrank"))
        End Function

        ''' <summary>
        ''' the in-patients in the hospital on dtDate
        ''' </summary>
        Public Function GetInPatientListFrontDesk(ByVal dtDate As Date, ByVal filter As String) As DataTable
            Return DBHelper.GetDataTable("SELECT IPADMISS.IP_NO, patient.PT_NO, patient.PTC_NAME AS ""PatientName"", patient.PTC_SEX, " &
                "to_char(IPADMISS.IPD_DATE, 'DD/MM/YYYY') AS ""AdmitDate"", to_char(IPADMISS.IPD_DISC, 'DD/MM/YYYY') AS ""DischargeDate"", " &
                "doctor.DOC_NAME AS ""DoctorName"", IPADMISS.BDC_NO AS ""BedNo"", " & AgeColumns("@p0") &
                " FROM IPADMISS JOIN patient ON patient.pt_no = IPADMISS.pt_no LEFT JOIN doctor ON doctor.do_code = IPADMISS.do_code " &
                "WHERE IPADMISS.IPD_DATE <= @p0 AND (IPADMISS.IPD_DISC IS NULL OR IPADMISS.IPD_DISC >= @p0) " & filter &
                " ORDER BY IPADMISS.IP_NO", dtDate.Date)
        End Function

        ''' <summary>
        ''' the out-patient visits of dtDate
        ''' </summary>
        Public Function GetOutPatientList(ByVal dtDate As Date, ByVal filter As String) As DataTable
            Return DBHelper.GetDataTable("SELECT to_char(visitdetl.VSD_DATE, 'DD/MM/YYYY') AS ""VSD_DATE"", patient.PT_NO, patient.PTC_NAME AS ""PatientName"", " &
                "patient.PTC_SEX, doctor.DOC_NAME AS ""DoctorName"", consroom.CRC_DESC, visitdetl.VSC_CONTACTPERSON, " & AgeColumns("visitdetl.VSD_DATE") &
                " FROM visitdetl JOIN patient ON patient.pt_no = visitdetl.pt_no LEFT JOIN doctor ON doctor.do_code = visitdetl.do_code " &
                "LEFT JOIN consroom ON consroom.cr_code = visitdetl.cr_code WHERE visitdetl.VSD_DATE = @p0 " & filter &
                " ORDER BY patient.PT_NO", dtDate.Date)
        End Function

        ''' <summary>
        ''' the patient's age on the date atDate in years, months and days
        ''' </summary>
        Private Function AgeColumns(ByVal atDate As String) As String
            Dim age As String = "age(" & atDate & ", patient.PTD_DOB)"
            Return "extract(year FROM " & age & ")::int AS PTN_YEARAGE, extract(month FROM " & age & ")::int AS PTN_MONTHAGE, " &
                "extract(day FROM " & age & ")::int AS PTN_DAYAGE"
        End Function

        ''' <summary>
        ''' the answered options of a feedback (alias B for the answers), with the user's rights
        ''' on each option's group and the feedback's own columns
        ''' </summary>
        Public Function GetFeedBack(ByVal filter As String, ByVal userCode As String, ByVal patientType As String) As DataTable
            Dim answers As String = ""
            For value As Integer = 0 To 5
                answers &= "CASE WHEN B.PFB_VALUE = " & value & " THEN 'true' ELSE 'false' END AS ""A" & value & """, "
            Next
            Return DBHelper.GetDataTable("SELECT O.PFN_ORDER AS ""forder"", O.PFOP_SLNO AS ""PFOP_SLNO"", O.GR_CODE AS ""GR_CODE"", O.SG_CODE AS ""SG_CODE"", " &
                "ROW_NUMBER() OVER (ORDER BY O.PFN_ORDER) AS ""SiNo"", G.GRC_DESC AS ""GRC_DESC"", S.SGC_DESC AS ""SGC_DESC"", O.PFC_OPTION AS ""PFC_OPTION"", " &
                answers & "B.PFB_REMARKS AS ""PFB_REMARKS"", B.PFB_ACTIONS AS ""PFB_ACTIONS"", " &
                "CASE WHEN B.PFB_ACTIONREQ = 'Y' THEN 'true' ELSE 'false' END AS ""ActionReq"", " &
                "CASE WHEN EXISTS (SELECT 1 FROM pfusergroup U WHERE U.user_code = @p0 AND U.gr_code = O.gr_code) THEN 'true' ELSE 'false' END AS ""rights"", " &
                "CASE WHEN F.PFB_VERIFIED = 'Y' THEN 'true' ELSE 'false' END AS ""STATUS"", " &
                "F.FBC_COMMENT, F.FTP_FBFILENAME, F.PSI, F.PFB_VERIFIED " &
                "FROM pfoption O JOIN pfgroup G ON G.gr_code = O.gr_code JOIN pfsubgroup S ON S.sg_code = O.sg_code " &
                "JOIN pfeedbackdetl B ON B.pfop_slno = O.pfop_slno JOIN pfeedback F ON F.pfb_slno = B.pfb_slno " &
                "WHERE O.PFC_TYPE = @p1 " & filter & " ORDER BY O.PFN_ORDER", userCode, patientType)
        End Function

        ''' <summary>
        ''' the number of feedbacks that the condition (beginning with WHERE) finds
        ''' </summary>
        Public Function GetFeedBackCount(ByVal condition As String) As String
            Return DBHelper.ExecuteScalar("SELECT COUNT(*) FROM pfeedback " & condition).ToString()
        End Function

        ''' <summary>
        ''' stores the answers of the options listed in dto.listitems, item for item, with the feedback's PSI
        ''' and cancelled flag; their actions and the feedback's other options stay as they are
        ''' </summary>
        Public Sub InsertFeedBackDetails(ByVal dto As PFeedBackDto)
            Dim options() As String = Split(dto.listitems, ",")
            Using con As NpgsqlConnection = DBHelper.Connect()
                Using tr As NpgsqlTransaction = con.BeginTransaction()
                    For i As Integer = 0 To options.Length - 1
                        Dim d As PFeedBackDetlDto = dto.FeedBackList(i)
                        DBHelper.Command(con, "UPDATE pfeedbackdetl SET pfb_value = @p2, pfb_remarks = @p3, pfb_actionreq = @p4, gr_code = @p5, sg_code = @p6 " &
                            "WHERE pfb_slno = @p0 AND pfop_slno = @p1", dto.FeedBackSlNo, options(i), CInt(d.AnswerValue), d.Remarks, d.ActionReq, d.GroupId, d.SubGroupId).ExecuteNonQuery()
                    Next
                    DBHelper.Command(con, "UPDATE pfeedback SET psi = @p1, pfb_canceled = @p2 WHERE pfb_slno = @p0",
                        dto.FeedBackSlNo, CDec(dto.PSI), If(dto.CancelledStatus, "Y", "N")).ExecuteNonQuery()
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' stores the feedback's comment and verified flag, and the action of each item with
        ''' FeedBackOrder k > 0 on the k-th option of dto.listitems
        ''' </summary>
        Public Sub UpdateFeedBackDetails(ByVal dto As PFeedBackDto)
            Dim options() As String = Split(dto.listitems, ",")
            Using con As NpgsqlConnection = DBHelper.Connect()
                Using tr As NpgsqlTransaction = con.BeginTransaction()
                    DBHelper.Command(con, "UPDATE pfeedback SET fbc_comment = @p1, pfb_verified = @p2 WHERE pfb_slno = @p0",
                        dto.FeedBackSlNo, dto.Comments, If(dto.VerifyStatus, "Y", "N")).ExecuteNonQuery()
                    For Each d As PFeedBackDetlDto In dto.FeedBackList
                        If d.FeedBackOrder > 0 Then
                            DBHelper.Command(con, "UPDATE pfeedbackdetl SET pfb_actions = @p2, pfb_action_status = @p3, pfb_actioneduser = @p4 " &
                                "WHERE pfb_slno = @p0 AND pfop_slno = @p1", dto.FeedBackSlNo, options(d.FeedBackOrder - 1), d.Action,
                                If(d.ActionStatus, "Y", "N"), d.ActionedUser).ExecuteNonQuery()
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
        End Sub
    End Class
End Namespace
