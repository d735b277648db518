''' <summary>
''' The EMR pages' AJAX requests; EMR-LoadTreatment_Sum answers with a visit's examination notes.
''' </summary>
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One helper per request serves the session check and the error log.
    ''' </summary>
    Dim objGenFun As New GenFunction

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' The session check runs outside the Try, so a caller with no signed-in user is redirected
        ' before any notes are read.
        objGenFun.CheckSession()
        Try
            If Request("ReqType") = "EMR-LoadTreatment_Sum" Then
                ' The notes are HTML-encoded, so '<b>' arrives as '&lt;b&gt;'.
                Response.Write(HttpUtility.HtmlEncode(New OpConsultBLL().GetExaminationNotes(Request("opn_key"))))
            End If
        Catch ex As Exception
            ' A failure is logged with the request address, and the caller gets no text.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
