Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' A patient's feedback as the action page saves it
    ''' </summary>
    Public Class PFeedBackDto
        Public Property FeedBackSlNo As String
        ''' <summary>the options of the grid's rows, comma separated, in row order</summary>
        Public Property listitems As String
        Public Property FeedBackList As New List(Of PFeedBackDetlDto)
        Public Property CancelledStatus As Boolean
        Public Property PSI As Double
        Public Property Comments As String
        Public Property VerifyStatus As Boolean
    End Class
End Namespace
