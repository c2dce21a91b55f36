Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' One answer of a patient's feedback
    ''' </summary>
    Public Class PFeedBackDetlDto
        ''' <summary>the ticked rank's value, -1 for none</summary>
        Public Property AnswerValue As Int64
        Public Property Remarks As String
        ''' <summary>Y or N</summary>
        Public Property ActionReq As String
        Public Property OptionSlNo As String
        Public Property GroupId As String
        Public Property SubGroupId As String
        ''' <summary>the 1-based grid row whose action this is; 0 for none</summary>
        Public Property FeedBackOrder As Integer
        Public Property Action As String
        Public Property ActionStatus As Boolean
        Public Property ActionedUser As String
    End Class
End Namespace
