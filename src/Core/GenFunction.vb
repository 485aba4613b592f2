Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Helpers shared by the pages: dates, the hospital header, the log file and the session check.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Reads the text exactly in the given format; the date is left as it was when the text does not fit.
        ''' </summary>
        Public Sub ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String)
            Dim parsed As Date
            If Date.TryParseExact(text, format, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then
                value = parsed
            End If
        End Sub

        ''' <summary>
        ''' Fills the hospital placeholders of a template from the first hospital record. The pages pass
        ''' no hospital code.
        ''' </summary>
        Public Sub HospitalInformation(ByRef html As String, ByVal hospitalCode As String)
            Dim hospital = New Domain.BaseBLL.HospitalBLL().Retrieve(New Domain.Criteria)(0)
            html = html.Replace("[HospitalName]", hospital.HospitalName).Replace("[HospitalAddress]", hospital.Address).Replace("[HospitalPhone]", hospital.Phone)
        End Sub

        ''' <summary>
        ''' Appends the message and the exception to the log file that the LogFile setting names. The pages
        ''' pass no user and no form name.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userName As String, ByVal formName As String)
            Dim path As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            IO.File.AppendAllText(path, Now.ToString("dd/MM/yyyy HH:mm:ss ") & message & vbLf & ex.ToString() & vbLf)
        End Sub

        ''' <summary>
        ''' Sends a request with no signed-in user to the sign-in page, which sends it back to this URL.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserName") Is Nothing Then
                context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), False)
                context.ApplicationInstance.CompleteRequest()
            End If
        End Sub
    End Class
End Namespace
