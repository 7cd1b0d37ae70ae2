Imports System.Configuration
Imports System.IO

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The page's general helpers: session check, client scripts, the log file and date text.
    ''' </summary>
    Public Class GenFunction

        Private Shared _scriptCount As Integer

        ''' <summary>
        ''' Sends a request without a signed-in user to the sign-in page (appSettings "LoginUrl"),
        ''' which brings the user back to this address afterwards.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If Convert.ToString(context.Session("UserCode")) = "" Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginUrl")) &
                                          "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>
        ''' Registers the script to run once the page, or the part an async postback updates, is
        ''' in place; with addScriptTag it waits for the document to be ready.
        ''' </summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, Optional ByVal addScriptTag As Boolean = False)
            If addScriptTag Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            ' Scripts registered together run as one block, so each ends its own statement.
            script &= ";" & Environment.NewLine
            ScriptManager.RegisterStartupScript(page, page.GetType(), "GenScript" & Threading.Interlocked.Increment(_scriptCount), script, True)
        End Sub

        Public Sub AddToLogFile(ByVal text As String, ByVal ex As Exception, ByVal source As String, ByVal extra As String)
            Dim logFile As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine &
                               If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        Public Function GetClientIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function

    End Class

End Namespace
