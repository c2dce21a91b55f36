Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' The hospital's settings
    ''' </summary>
    Public Class HospitalSettingsDto
        ''' <summary>address of the server holding the patients' documents</summary>
        Public Property WebImagePath As String
    End Class
End Namespace
