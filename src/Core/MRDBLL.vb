Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Medical records (the action page only creates one)
    ''' </summary>
    Public Class MRDBLL
    End Class
End Namespace
