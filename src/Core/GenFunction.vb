Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Functions the screens share: session check, dates, the error log
    ''' </summary>
    Public Class GenFunction
        ''' <summary>
        ''' sends a browser that has not signed in to the sign-in page, which brings it back here
        ''' </summary>
        Public Sub CheckSession()
            Dim ctx As HttpContext = HttpContext.Current
            If ctx.Session Is Nothing OrElse ctx.Session("UserCode") Is Nothing OrElse ctx.Session("UserCode").ToString() = "" Then
                ctx.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(ctx.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>
        ''' reads text written in exactly the given format into dtDate; text that doesn't fit leaves dtDate as it was
        ''' </summary>
        Public Sub ConvertToDate(ByVal text As String, ByRef dtDate As Date, ByVal format As String)
            Dim parsed As Date
            If Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then dtDate = parsed
        End Sub

        ''' <summary>
        ''' appends the time, the message and the exception to App_Data/ErrorLog.txt
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal module1 As String, ByVal module2 As String)
            Dim folder As String = HostingEnvironment.MapPath("~/App_Data")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & " " & Convert.ToString(ex) & Environment.NewLine)
        End Sub
    End Class
End Namespace
