Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' A feedback rank (the page only creates one)
    ''' </summary>
    Public Class PFeedBackRankDto
    End Class
End Namespace
