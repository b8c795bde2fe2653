Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Functions the pages share: the session check, browser scripts, dates and the log file.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' A request with no signed-in user (Session("UserCode")) is sent to the sign-in page that
        ''' the LoginPage setting names, with its own address as ReturnUrl, and ends there.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If String.IsNullOrEmpty(Convert.ToString(context.Session("UserCode"))) Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginPage")) + "?ReturnUrl=" + HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>
        ''' Has the script run in the browser after full and partial postbacks alike. A startup
        ''' script runs once the form's inputs exist; a script block runs where the form starts.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal IsStartupScript As Boolean)
            If IsStartupScript Then
                ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.GetType(), script, script, True)
            End If
        End Sub

        ''' <summary>
        ''' True, with the date, where the text is a date in exactly that format; False for empty or
        ''' malformed text.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the time, the message, the two details and the exception to the file that the
        ''' LogFile setting names. Never throws: a log that cannot be written is passed over.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal detail1 As String, ByVal detail2 As String)
            Try
                File.AppendAllText(HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile")),
                                   String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} {3}{4}{5}{4}", Now, message, detail1, detail2, Environment.NewLine, ex))
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The client's address as the request gives it.
        ''' </summary>
        Public Function GetClientIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function
    End Class
End Namespace
