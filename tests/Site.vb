Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Cylaza.Sysatro.CAS.Core

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running site (SITE_URL) as a browser sees it, and the test database (CAS_DATABASE)
''' </summary>
Public Class Site
    Public Const Page As String = "/PF/PatientFeedBackUpdateAction.aspx?"
    Public Const InPatient As String = "pt_no=PT0001&ipNo=IP0001&fbSlNo=FB0001&fbDate=10/12/2026"
    Public Const OutPatient As String = "pt_no=PT0002&fbSlNo=FB0002&fbDate=10/12/2026"

    Private ReadOnly _client As HttpClient
    Public LastUrl As Uri

    Public Sub New()
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        _client.BaseAddress = New Uri(Environment.GetEnvironmentVariable("SITE_URL"))
    End Sub

    ''' <summary>
    ''' a browser signed in through the sign-in stand-in
    ''' </summary>
    Public Shared Function SignedIn(ByVal userCode As String) As Site
        Dim s As New Site
        s.GetText("/Login.aspx?UserCode=" & userCode & "&UserName=Tester&HoCode=H1")
        Return s
    End Function

    Public Function GetText(ByVal url As String) As String
        Dim r As HttpResponseMessage = _client.GetAsync(url).Result
        LastUrl = r.RequestMessage.RequestUri
        r.EnsureSuccessStatusCode()
        Return r.Content.ReadAsStringAsync().Result
    End Function

    Public Function Open(ByVal query As String) As String
        Return GetText(Page & query)
    End Function

    ''' <summary>
    ''' posts the form of the page opened with query, as a browser would with the changes made
    ''' (Nothing unticks or leaves out a field), as a click on the button target
    ''' </summary>
    Public Function Click(ByVal query As String, ByVal target As String, ByVal changes As Dictionary(Of String, String)) As String
        Dim html As String = Open(query)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(html, "<(input|textarea)\b([^>]*)>(?:([^<]*)</textarea>)?")
            Dim tag As String = m.Groups(2).Value
            Dim name As String = Attr(tag, "name"), type As String = Attr(tag, "type")
            If name Is Nothing OrElse tag.Contains("disabled") OrElse type = "button" OrElse type = "submit" Then Continue For
            If type = "checkbox" Then
                If tag.Contains("checked") Then fields(name) = "on"
            ElseIf m.Groups(1).Value = "textarea" Then
                fields(name) = WebUtility.HtmlDecode(m.Groups(3).Value).Trim()
            Else
                fields(name) = WebUtility.HtmlDecode(If(Attr(tag, "value"), ""))
            End If
        Next
        For Each c As KeyValuePair(Of String, String) In changes
            If c.Value Is Nothing Then fields.Remove(c.Key) Else fields(c.Key) = c.Value
        Next
        fields("__EVENTTARGET") = target
        Dim body As String = String.Join("&", fields.Select(Function(f) f.Key & "=" & Uri.EscapeDataString(f.Value)))
        Dim r As HttpResponseMessage = _client.PostAsync(Page & query, New StringContent(body, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        r.EnsureSuccessStatusCode()
        Return r.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>the posted name of a control in the grid's row (0-based)</summary>
    Public Shared Function Row(ByVal index As Integer, ByVal control As String) As String
        Return "grdOptions$ctl" & (index + 2).ToString("00") & "$" & control
    End Function

    ''' <summary>the tag of the element with that id ("" when it is not rendered)</summary>
    Public Shared Function Tag(ByVal html As String, ByVal id As String) As String
        Return Regex.Match(html, "<[a-z]+ [^>]*id=""" & id & """[^>]*>").Value
    End Function

    ''' <summary>the tag of a control in the grid's row (0-based)</summary>
    Public Shared Function RowTag(ByVal html As String, ByVal index As Integer, ByVal control As String) As String
        Return Tag(html, "grdOptions_ctl" & (index + 2).ToString("00") & "_" & control & "_" & index)
    End Function

    Public Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\b" & name & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    ''' <summary>
    ''' the test database back to the sample data, then the statements given
    ''' </summary>
    Public Shared Sub Reset(Optional ByVal statements As String = "")
        Dim sample As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "stubs", "sample.sql"))
        DBHelper.ExecuteScalar("TRUNCATE hospsettings, cmenu, usermenu, doctor, consroom, patient, ipadmiss, visitdetl, pfrank, pfgroup, " &
            "pfsubgroup, pfoption, pfusergroup, pfeedback, pfeedbackdetl; " & sample & statements)
    End Sub

    Public Shared Function Rows(ByVal sql As String) As DataTable
        Return DBHelper.GetDataTable(sql)
    End Function
End Class
