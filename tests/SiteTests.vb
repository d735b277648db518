Imports System.Diagnostics
Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The site as test.sh serves it on 127.0.0.1:8080; each test sets up the rows it checks.
''' </summary>
Public Class SiteTests
    ''' <summary>
    ''' Project folder, found once from the test output folder; the database and error log paths are
    ''' built from it.
    ''' </summary>
    Private Shared ReadOnly Root As String = FindRoot(AppContext.BaseDirectory)
    ''' <summary>
    ''' DoCode is empty, so visits are not filtered by doctor, and tests append more query values.
    ''' </summary>
    Private Const Page As String = "/ExaminationSummary.aspx?pt_no=T1&DoCode="

    Private Shared Function FindRoot(ByVal Folder As String) As String
        ' Climbs one folder at a time to the one holding start.sh; TrimEnd drops a trailing slash
        ' so GetDirectoryName returns the parent, not the same folder.
        Return If(File.Exists(Path.Combine(Folder, "start.sh")), Folder, FindRoot(Path.GetDirectoryName(Folder.TrimEnd("/"c))))
    End Function

    Private Shared Sub Sql(ByVal Statements As String)
        ' The sqlite3 command-line tool writes to the same database file the running site reads.
        Dim Run As Process = Process.Start("sqlite3", {Path.Combine(Root, "src/App_Data/Emr.db"), Statements})
        Run.WaitForExit()
        ' A failing statement stops the test here rather than in a later page assertion.
        Assert.Equal(0, Run.ExitCode)
    End Sub

    Private Shared Sub SetUpVisits()
        ' Earlier T1 rows are deleted first, so every run starts with two visits by different
        ' doctors on different days.
        Sql("DELETE FROM OpVisit WHERE pt_no = 'T1'; INSERT INTO OpVisit (pt_no, DoCode, VisitDate, VisitSlNo) VALUES ('T1', 'D01', '2025-02-10', 1), ('T1', 'D02', '2025-05-20', 1);")
    End Sub

    Private Shared Function NewClient(Optional ByVal FollowRedirects As Boolean = True) As HttpClient
        ' Tests turn off redirect following to see the sign-in redirect itself; the handler keeps
        ' cookies, so the session from sign-in carries to later requests.
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = FollowRedirects}) With {.BaseAddress = New Uri("http://127.0.0.1:8080")}
    End Function

    ''' <summary>Signs in through the stand-in, which returns to Address, and gives that answer.</summary>
    Private Shared Function SignInAndOpen(ByVal Client As HttpClient, ByVal Address As String) As String
        ' The login page stores UserName in the session and redirects to ReturnUrl; the client
        ' follows it, so the text is the target page as a signed-in user sees it.
        Return Client.GetStringAsync("/stubs/Login.aspx?UserName=tester&ReturnUrl=" & Uri.EscapeDataString(Address)).Result
    End Function

    ''' <summary>Clicks Show with the dates given, as the page's async postback does.</summary>
    Private Shared Function Show(ByVal FromDate As String, ByVal ToDate As String) As String
        ' The GET and the postback share this client, and so the session cookie.
        Dim Client As HttpClient = NewClient()
        ' These are the fields of an UpdatePanel async postback for the Show button.
        Dim Fields As New Dictionary(Of String, String) From {
            {"ScriptManager1", "UpdatePanel1|btnShow"}, {"__EVENTTARGET", "btnShow"}, {"__EVENTARGUMENT", ""},
            {"__ASYNCPOST", "true"}, {"txtFrmDate", FromDate}, {"txtToDate", ToDate}, {"hdnPrintRights", ""}}
        ' The view state and event validation values are copied from the rendered page so the
        ' postback carries them.
        For Each Hidden As Match In Regex.Matches(SignInAndOpen(Client, Page), "id=""(__VIEWSTATE|__EVENTVALIDATION)"" value=""([^""]*)""")
            Fields(Hidden.Groups(1).Value) = Hidden.Groups(2).Value
        Next
        Dim Post As New HttpRequestMessage(HttpMethod.Post, Page) With {.Content = New FormUrlEncodedContent(Fields)}
        ' This header asks for partial rendering, so the answer is an UpdatePanel delta, not a
        ' full page.
        Post.Headers.Add("X-MicrosoftAjax", "Delta=true")
        ' The delta holds the refreshed panel and the scripts registered during the postback.
        Return Client.SendAsync(Post).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub SignInSendsToTheStandInAndBack()
        ' Redirects are not followed here, so the answer is the redirect the session check sends.
        Dim Answer As HttpResponseMessage = NewClient(False).GetAsync(Page).Result
        ' ReturnUrl must be the original path and query, escaped; the comparison ignores letter
        ' case.
        Assert.Equal("/stubs/Login.aspx?ReturnUrl=" & Uri.EscapeDataString(Page), Answer.Headers.Location.OriginalString, ignoreCase:=True)
        ' Once signed in, the same address renders the page.
        Assert.Contains("id=""lblFrom""", SignInAndOpen(NewClient(), Page))
    End Sub

    <Fact>
    Public Sub OpenListsTheWholeVisitHistoryLatestFirst()
        SetUpVisits()
        Dim Html As String = SignInAndOpen(NewClient(), Page)
        ' With no dates given, the period runs from the earliest to the latest visit, shown
        ' day/month/year.
        Assert.Contains("<span id=""lblFrom"">10/02/2025</span> to <span id=""lblTo"">20/05/2025</span>", Html)
        ' The latest visit is listed first, at index 0.
        Assert.Contains("CreateSubDiv('20/05/2025','0','Dr. Ravi Nair , Cardiology','../AjaxRequest.aspx?ReqType=EMR-LoadTreatment_Sum&pt_no=T1", Html)
        Assert.Contains("CreateSubDiv('10/02/2025','1','Dr. Asha Menon , General Medicine'", Html)
        Assert.Contains("CreateDynamicDiv();", Html)
    End Sub

    <Fact>
    Public Sub DoCodeNarrowsTheListToThatDoctor()
        SetUpVisits()
        Dim Html As String = SignInAndOpen(NewClient(), "/ExaminationSummary.aspx?pt_no=T1&DoCode=D01")
        ' With DoCode D01, only that doctor's visit is left, now at index 0.
        Assert.Contains("CreateSubDiv('10/02/2025','0','Dr. Asha Menon", Html)
        Assert.DoesNotContain("Ravi Nair", Html)
    End Sub

    <Fact>
    Public Sub DefaultPeriodRunsFromThatManyMonthsAgoToToday()
        Dim Html As String = SignInAndOpen(NewClient(), Page & "&defaultPeriod=3")
        ' The escaped slashes are literal, so the separator is '/' in any culture.
        Assert.Contains($"<span id=""lblFrom"">{Date.Today.AddMonths(-3):dd\/MM\/yyyy}</span> to <span id=""lblTo"">{Date.Today:dd\/MM\/yyyy}</span>", Html)
    End Sub

    <Fact>
    Public Sub NoVisitsSaysSoAndHidesTheTools()
        ' With no visits, MIN and MAX come back NULL, and the From label shows today.
        Sql("DELETE FROM OpVisit WHERE pt_no = 'T1';")
        Dim Html As String = SignInAndOpen(NewClient(), Page)
        Assert.Contains($"<span id=""lblFrom"">{Date.Today:dd\/MM\/yyyy}</span>", Html)
        Assert.Contains("There is no examination summary available.", Html)
        Assert.Contains("$('#divTools').hide();", Html)
    End Sub

    <Fact>
    Public Sub ShowListsThePeriodWithBothBoundsIncluded()
        SetUpVisits()
        ' Both dates are the first visit's day; BETWEEN includes it and leaves out the later
        ' visit.
        Dim Delta As String = Show("10/02/2025", "10/02/2025")
        Assert.Contains("<span id=""lblFrom"">10/02/2025</span> to <span id=""lblTo"">10/02/2025</span>", Delta)
        Assert.Contains("CreateSubDiv('10/02/2025','0'", Delta)
        Assert.DoesNotContain("20/05/2025','", Delta)
    End Sub

    ''' <summary>
    ''' The cases are a blank From, a To that is only a space, a year-first date, and a day that
    ''' does not exist; ConvertToDate needs the exact format and a real day.
    ''' </summary>
    <Theory>
    <InlineData("", "20/05/2025", "ShowError('Warning','From Date Cannot be Blank')")>
    <InlineData("20/05/2025", " ", "ShowError('Warning','To Date Cannot be Blank')")>
    <InlineData("2025-05-20", "20/05/2025", "ShowError('Error','Invalid Date Format')")>
    <InlineData("20/05/2025", "31/02/2026", "ShowError('Error','Invalid Date Format')")>
    Public Sub ShowRejectsBlankAndBadDates(ByVal FromDate As String, ByVal ToDate As String, ByVal Warning As String)
        ' Visits exist, so a missing CreateSubDiv shows the dates were rejected, not that no data
        ' was found.
        SetUpVisits()
        Dim Delta As String = Show(FromDate, ToDate)
        Assert.Contains(Warning, Delta)
        Assert.DoesNotContain("CreateSubDiv(", Delta)
    End Sub

    <Theory>
    <InlineData(1, "http://pacs.test/v?", "Format-4", "<a href='http://pacs.test/v?PatientID=12&amp;Username=u&amp;Password=p'  target='_blank' ")>
    <InlineData(1, "/pacs?id=", "Format-1", "<a href='/pacs?id=0012%20ab'  class=")>
    <InlineData(0, "/pacs?id=", "Format-1", Nothing)>
    Public Sub PacsLinkFollowsTheSettings(ByVal Enabled As Integer, ByVal Link As String, ByVal LinkFormat As String, ByVal Anchor As String)
        ' Format-4 adds PatientID, Username and Password to the link, and Format-1 adds only the
        ' escaped patient number, so "0012 ab" becomes 0012%20ab.
        Sql($"UPDATE HospitalSettings SET EnablePACSButton = {Enabled}, PacsLink = '{Link}', PacsLinkFormat = '{LinkFormat}', PacsUserName = 'u', PacsPassword = 'p';")
        Dim Html As String = SignInAndOpen(NewClient(), "/ExaminationSummary.aspx?pt_no=" & Uri.EscapeDataString("0012 ab"))
        If Anchor Is Nothing Then
            ' With the button off, the PACS block is not rendered at all.
            Assert.DoesNotContain("divTreatmentPacs", Html)
        Else
            Assert.Contains("<div id=""divTreatmentPacs"">" & Anchor, Html)
        End If
    End Sub

    <Fact>
    Public Sub AVisitsDetailsAreItsNotesEncoded()
        ' The row is given by column order, and its notes hold markup and an ampersand.
        Sql("DELETE FROM OpVisit WHERE OPN_KEY = 9001; INSERT INTO OpVisit VALUES (9001, 'T2', 'D01', '2025-01-01', 1, '<b>BP</b> & pulse');")
        ' The answer must be exactly the encoded notes, with no page markup around them.
        Assert.Equal("&lt;b&gt;BP&lt;/b&gt; &amp; pulse", SignInAndOpen(NewClient(), "/AjaxRequest.aspx?ReqType=EMR-LoadTreatment_Sum&opn_key=9001"))
    End Sub

    <Fact>
    Public Sub ErrorsAreLoggedAndThePageStillAnswers()
        ' The PACS link is turned on, and the address below has no pt_no.
        Sql("UPDATE HospitalSettings SET EnablePACSButton = 1, PacsLink = '/pacs?id=', PacsLinkFormat = 'Format-1';")
        Dim Log As String = Path.Combine(Root, "src/App_Data/ErrorLog.txt")
        ' The log is deleted first, so the anchored match reads only this request's entry.
        File.Delete(Log)
        Assert.Contains("id=""lblFrom""", SignInAndOpen(NewClient(), "/ExaminationSummary.aspx"))
        ' The entry starts with the time, then the method name and message the way AddToLogFile
        ' writes them.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Method : CallPacsLink , Exception: ", File.ReadAllText(Log))
    End Sub
End Class
