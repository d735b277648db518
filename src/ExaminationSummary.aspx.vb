' Shows a patient's examination summary as one block per visit within a date range. On first load
' it builds the PACS link, then picks the range: either the patient's whole visit span or the last
' `defaultPeriod` months up to today. It writes that range to the labels and the two date inputs,
' then lists the visits. The Show button checks the entered dates and rebuilds the list.
' `GetVisitWiseExaminationList` reads its range back from `txtFrmDate`/`txtToDate`, so those must
' be filled first. It binds the repeater and emits client script that creates one sub-div per
' visit, each pointing at an AjaxRequest URL that loads that visit's treatment summary.
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection
Imports System.Globalization
Imports System.Web

Partial Class EMR_ExaminationSummary
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One helper per page instance, used for the session check, script registration, date parsing
    ''' and error logging.
    ''' </summary>
    Dim objGenFun As New GenFunction

#Region "Page Events"
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, before any data is read.
        objGenFun.CheckSession()
        If Not IsPostBack Then
            CallPacsLink()
            ' Zero means use the patient's full visit span; this happens when `defaultPeriod` is
            ' absent or is given as 0.
            Dim iPeriod As Integer = 0
            If Not IsNothing(Request.Item("defaultPeriod")) Then
                iPeriod = Convert.ToInt32(Request.Item("defaultPeriod"))
            End If
            If iPeriod = 0 Then
                Dim dtVisitPeriod As DataTable
                Dim objOpConsultBLL As New OpConsultBLL

                ' Both ends start at today, so a patient with no visits, or with null min/max
                ' dates, gets a one-day range of today.
                Dim dVisitFromdate As Date = Date.Now
                Dim dVisitTodate As Date = Date.Now
                dtVisitPeriod = objOpConsultBLL.GetTotVisitPeriod(Request.Item("pt_no"))

                If dtVisitPeriod.Rows.Count > 0 Then
                    If IsDBNull(dtVisitPeriod.Rows(0).Item("MinVisitDate")) = False Then dVisitFromdate = CDate(dtVisitPeriod.Rows(0).Item("MinVisitDate"))
                    If IsDBNull(dtVisitPeriod.Rows(0).Item("MaxVisitDate")) = False Then dVisitTodate = CDate(dtVisitPeriod.Rows(0).Item("MaxVisitDate"))
                End If
                ' The invariant culture keeps the '/' separators whatever the server culture is;
                ' the list method parses back this same dd/MM/yyyy pattern.
                lblFrom.InnerText = dVisitFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                lblTo.InnerText = dVisitTodate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                txtFrmDate.Value = dVisitFromdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                txtToDate.Value = dVisitTodate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Else
                ' The range runs from today minus `iPeriod` months up to today; for example, 15/08
                ' with a period of 3 gives 15/05 to 15/08.
                lblFrom.InnerText = Date.Now.AddMonths(-iPeriod).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                lblTo.InnerText = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                txtFrmDate.Value = Date.Now.AddMonths(-iPeriod).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                txtToDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            End If
            GetVisitWiseExaminationList()
            ' Registered in both branches, so the date picker is set up after every request,
            ' postback or not.
            objGenFun.RunScript(Me, "InitializeDatePicker()", True)
        Else
            objGenFun.RunScript(Me, "InitializeDatePicker()", True)
        End If
    End Sub

    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            ' Wrapping the script in jQuery's ready handler delays it until the DOM is loaded.
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key combines a timestamp with a random value so that several blocks registered in
        ' one request get distinct keys. ScriptManager ignores a second block with the same key.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
#End Region

    Protected Sub btnShow_ServerClick(sender As Object, e As System.EventArgs) Handles btnShow.ServerClick
        Try
            ' Blank fields are rejected here; if they reached the list method it would treat them
            ' as an open (default) date rather than an error.
            If String.IsNullOrEmpty(txtFrmDate.Value.Trim()) Then
                objGenFun.RunScript(Me, "ShowError('Warning','From Date Cannot be Blank')", False)
                txtFrmDate.Focus()
                Exit Sub
            End If
            If String.IsNullOrEmpty(txtToDate.Value.Trim()) Then
                objGenFun.RunScript(Me, "ShowError('Warning','To Date Cannot be Blank')", False)
                txtToDate.Focus()
                Exit Sub
            End If
            lblFrom.InnerText = txtFrmDate.Value
            lblTo.InnerText = txtToDate.Value
            GetVisitWiseExaminationList()
        Catch ex As Exception
            ' Exceptions are logged with the method name and raw URL, and no message is shown to
            ' the user.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub GetVisitWiseExaminationList()
        Try

            Dim objClassFunc As New ClassDbFunctions
            Dim VisitdataTable As DataTable
            Dim objOpVisitsBLL As New OpConsultBLL
            Dim strTreatmentSumUrl As String = ""
            Dim fromDate As Date
            Dim todate As Date
            ' A blank field leaves the date as `Nothing`, which is Date's default value. That
            ' default is what gets passed to the query as the limit.
            If Not (String.IsNullOrEmpty(txtFrmDate.Value.Trim)) Then
                If objGenFun.ConvertToDate(txtFrmDate.Value.Trim, fromDate, "dd/MM/yyyy") = False Then
                    objGenFun.RunScript(Me, "ShowError('Error','Invalid Date Format')", False)
                    Exit Sub
                End If
            Else
                fromDate = Nothing
            End If
            If Not (String.IsNullOrEmpty(txtToDate.Value.Trim)) Then
                If objGenFun.ConvertToDate(txtToDate.Value.Trim, todate, "dd/MM/yyyy") = False Then
                    objGenFun.RunScript(Me, "ShowError('Error','Invalid Date Format')", False)
                    Exit Sub
                End If
            Else
                todate = Nothing
            End If
            ' `pt_no` and `DoCode` are taken from the request as they stand, for both the query
            ' and the per-visit URLs.
            VisitdataTable = objOpVisitsBLL.GetOpVisitsInGivenLimits(Request("pt_no"), Request("DoCode"), fromDate, todate)
            rptrExm.DataSource = VisitdataTable
            rptrExm.DataBind()
            Dim J As Integer
            Dim strValue As String = ""
            ' Each visit row gets its own URL. `opn_key` and `VisitSlNo` come from the row, and
            ' the remaining parameters are forwarded from this page's request, URL-encoded.
            For J = 0 To VisitdataTable.Rows.Count - 1
                strTreatmentSumUrl = "../AjaxRequest.aspx?ReqType=EMR-LoadTreatment_Sum&pt_no=" & HttpUtility.UrlEncode(Request("pt_no")) _
                    & "&DoCode=" & HttpUtility.UrlEncode(Request("DoCode")) _
                    & "&opn_key=" & VisitdataTable.Rows(J).Item("OPN_KEY") _
                    & "&VisitDate=" & objClassFunc.GetDateString(CDate(VisitdataTable.Rows(J).Item("VISITDATE")), "dd/MM/yyyy") _
                    & "&From=" & HttpUtility.UrlEncode(Request("From")) _
                    & "&EntryFrom=" & HttpUtility.UrlEncode(Request("EntryFrom")) _
                    & "&VisitNo=" & HttpUtility.UrlEncode(Request("VisitNo")) _
                    & "&MultiVitals=" & HttpUtility.UrlEncode(Request("MultiVitals")) _
                    & "&VisitSlNo=" & VisitdataTable.Rows(J).Item("VisitSlNo") _
                    & "&ExmSum=Y" _
                    & "&HIDEPRESCRIPTION=" & HttpUtility.UrlEncode(Request("HIDEPRESCRIPTION"))
                ' Each call passes the visit date, the row index J, the doctor/speciality label
                ' and the URL. The label and URL are JavaScript-string-encoded so quotes in them
                ' cannot break the single-quoted arguments.
                strValue += "CreateSubDiv('" & objClassFunc.GetDateString(CDate(VisitdataTable.Rows(J).Item("VISITDATE")), "dd/MM/yyyy") & "','" & J & "','" & HttpUtility.JavaScriptStringEncode(Convert.ToString(VisitdataTable.Rows(J).Item("SalutAlieas") & " " & VisitdataTable.Rows(J).Item("Doctor") & " , " & VisitdataTable.Rows(J).Item("Speciality"))) & "','" & HttpUtility.JavaScriptStringEncode(strTreatmentSumUrl) & "');"
            Next
            ' This runs after all the sub-div calls and is emitted even when there are no rows.
            strValue += "CreateDynamicDiv();"
            ' The fixed key means only one such startup block is registered per request.
            ScriptManager.RegisterStartupScript(Me, Me.Page.GetType(), "Script", strValue, True)
            ' With no visits, the content area is replaced by a notice and the tools bar is
            ' hidden.
            If VisitdataTable.Rows.Count = 0 Then
                objGenFun.RunScript(Me, "$('#divContent').html('<div class=""cssNoContent"">There is no examination summary available.</div>');$('#divTools').hide();", True)
            End If
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the settings were read and applied without an exception, and False after
    ''' logging one. `Page_Load` ignores the value.
    ''' </summary>
    Private Function CallPacsLink() As Boolean
        'divTreatmentPacs
        Dim SettingsBLL As New SettingsBLL
        Dim bReturn As Boolean
        Dim HospitalSettingsDto As HospitalSettingsDto
        Dim strUrl As String = ""
        Try
            HospitalSettingsDto = SettingsBLL.GetHospitalSettings
            ' If the button is disabled the div is hidden. If it is enabled but the link is empty,
            ' the div keeps its markup unchanged.
            If HospitalSettingsDto.EnablePACSButton = True Then
                If (HospitalSettingsDto.PacsLink.Trim.Length > 0) Then
                    ' Format-4 applies `Val` to `pt_no`, which keeps only its leading numeric
                    ' part, so "00123" gives 123 and "12AB" gives 12. It then appends the user
                    ' name and password as query parameters. Other formats append the trimmed,
                    ' escaped `pt_no` directly to the link.
                    If (HospitalSettingsDto.PacsLinkFormat = "Format-4") Then
                        strUrl = HospitalSettingsDto.PacsLink & "PatientID=" & Val(Request.Item("pt_no")) & "&Username=" & HospitalSettingsDto.PacsUserName & "&Password=" & HospitalSettingsDto.PacsPassword
                        ' The link opens in a new tab only when the URL starts with "http" in any
                        ' letter case; any other URL opens in the same window. The URL is
                        ' attribute-encoded before it goes into the href.
                        divTreatmentPacs.InnerHtml = CStr("<a href='" & HttpUtility.HtmlAttributeEncode(strUrl) & "' " & IIf(Left(strUrl, 4).ToLower() = "http", " target='_blank' ", "") & " class='NewButton' style='color: black;text-decoration: none;padding: 6px;'>PACS Result View</a>")
                    Else
                        strUrl = HospitalSettingsDto.PacsLink & Uri.EscapeDataString(Request.Item("pt_no").ToString.Trim)
                        divTreatmentPacs.InnerHtml = CStr("<a href='" & HttpUtility.HtmlAttributeEncode(strUrl) & "' " & IIf(Left(strUrl, 4).ToLower() = "http", " target='_blank' ", "") & " class='NewButton' style='color: black;text-decoration: none;padding: 6px;'>PACS Result View</a>")
                    End If
                End If
            Else
                divTreatmentPacs.Visible = False
            End If
            bReturn = True
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            bReturn = False
        End Try
        Return bReturn
    End Function
End Class
