Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS

    ''' <summary>
    ''' Session, date and logging helpers used by the pages.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Sends the browser to the sign-in page (appSettings SignInUrl) when no user is signed in.
        ''' </summary>
        Public Sub CheckSession()
            If CStr(HttpContext.Current.Session("UserCode")) = "" Then
                HttpContext.Current.Response.Redirect(ConfigurationManager.AppSettings("SignInUrl"))
            End If
        End Sub

        ''' <summary>
        ''' Reads text in the given format; False leaves result at its default.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the message, the two notes and the exception to App_Data/Log.txt inside the app.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal details As String)
            Dim logFile As String = HostingEnvironment.MapPath("~/App_Data/Log.txt")
            Directory.CreateDirectory(Path.GetDirectoryName(logFile))
            File.AppendAllText(logFile, String.Join(" | ", Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), message, source, details) & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

    End Class

End Namespace
