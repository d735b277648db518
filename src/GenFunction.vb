''' <summary>
''' Functions shared by the site's pages: the sign-in check, client scripts, date parsing and
''' the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Sends a request whose session has no signed-in user to the sign-in page named by the
    ''' LoginUrl setting, with the address to come back to.
    ''' </summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("UserName") Is Nothing Then
            context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub

    Public Sub RunScript(ByVal page As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(page, page.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' True with dDate set when strDate is exactly in strFormat and names a real day.
    ''' </summary>
    Public Function ConvertToDate(ByVal strDate As String, ByRef dDate As Date, ByVal strFormat As String) As Boolean
        Return Date.TryParseExact(strDate, strFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dDate)
    End Function

    ''' <summary>
    ''' Appends the message, with its time, to App_Data/ErrorLog.txt.
    ''' </summary>
    Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strUserId As String, ByVal strPageName As String)
        File.AppendAllText(HttpContext.Current.Server.MapPath("~/App_Data/ErrorLog.txt"),
            Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & strMessage & " " & strUserId & " " & strPageName & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub
End Class
