Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' The hospital's settings
    ''' </summary>
    Public Class SettingsBLL
        ''' <summary>
        ''' Reads webimagepath from the first row hospsettings returns; when the table has no rows,
        ''' the DTO comes back with WebImagePath left as Nothing.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim dt As DataTable = DBHelper.GetDataTable("SELECT webimagepath FROM hospsettings")
            Dim dto As New HospitalSettingsDto
            If dt.Rows.Count > 0 Then dto.WebImagePath = dt.Rows(0)("webimagepath").ToString()
            Return dto
        End Function
    End Class
End Namespace
