Imports System.Globalization
Imports System.IO
Imports Xunit

''' <summary>
''' Each job of the Action on Retesting page, then the rules and error paths that the jobs rest on,
''' over HTTP against the site and the PostgreSQL database that run.sh starts. Every test starts
''' signed in as U1 of hospital H1 (back-days 5) with three results: A1 in the range with no action,
''' B1 before the range, and C1 in the range with its actions saved.
''' </summary>
Public Class ActionOnRetestingTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own client and its own
    ''' session cookie.
    ''' </summary>
    Private ReadOnly page As New PageClient

    Public Sub New()
        ' Both tables are emptied first so that rows left by an earlier test cannot appear in a
        ' list.
        Scalar("DELETE FROM lab_retest_result")
        Scalar("DELETE FROM lab_parameter")
        ' A back-days value of 5 for H1 makes the page open on the range from five days ago to
        ' today.
        Scalar("INSERT INTO lab_parameter (ho_code, backdays) VALUES ('H1', 5)")
        ' A1 lies two days back, inside the default range, with no action. B1 lies ten days back,
        ' outside the range. C1 lies one day back with both actions saved, so it shows only under
        ' View Previous.
        AddResult("A1", 2)
        AddResult("B1", 10)
        AddResult("C1", 1, "Recollected", "Daily QC")
        ' Signing in comes after the rows are inserted. The sign-in returns to the page, so Html
        ' already holds the page's first render.
        page.SignIn("U1", "H1")
    End Sub

    ''' <summary>
    ''' The text uses the dd/MM/yyyy layout of the page's date boxes. DaysBack(0) gives today.
    ''' </summary>
    Private Shared Function DaysBack(ByVal days As Integer) As String
        Return Today.AddDays(-days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub OpeningSignedInShowsTheBackdaysRangeAndItsResultsWithNoAction()
        Assert.Equal(DaysBack(5), page.Value("txtFrmDate"))
        Assert.Equal(DaysBack(0), page.Value("txtToDate"))
        Assert.True(page.Lists("A1"))
        Assert.False(page.Lists("B1"))
        Assert.False(page.Lists("C1"))
    End Sub

    <Fact>
    Public Sub OpeningWithNoSessionGoesToTheSignInPage()
        ' This new client has no cookie, so it has no session.
        Dim stranger As New PageClient
        stranger.Open()
        ' HttpClient follows the redirect, so Address is the final sign-in address.
        Assert.Equal("/stubs/Login.aspx", stranger.Address.AbsolutePath)
        ' The ReturnUrl is the page path encoded with lowercase %2f, as HttpUtility.UrlEncode
        ' writes it in CheckSession.
        Assert.Equal("?ReturnUrl=%2fLabResult%2fActionOnRetesting.aspx", stranger.Address.Query)
    End Sub

    <Fact>
    Public Sub SearchListsTheTypedRange()
        ' A range from 12 to 8 days back holds B1 (10 days) but not A1 (2 days).
        page.PostBack("txtFrmDate", DaysBack(12), "txtToDate", DaysBack(8), "btnShow", " Search [Alt+R]")
        Assert.True(page.Lists("B1"))
        Assert.False(page.Lists("A1"))
    End Sub

    <Fact>
    Public Sub ViewPreviousListsTheActionedResultsWithTheirActions()
        ' The post names btnPrevious as the event target, the way a script-driven postback does.
        page.PostBack("__EVENTTARGET", "btnPrevious")
        Assert.True(page.Lists("C1"))
        Assert.False(page.Lists("A1"))
        ' The saved actions come back as the contents of the rows' text areas.
        Assert.Contains(">Recollected</textarea>", page.Html)
        Assert.Contains(">Daily QC</textarea>", page.Html)
    End Sub

    <Fact>
    Public Sub SaveStoresBothActionsAndMovesTheResultToViewPrevious()
        page.Save("A1", "Recalibrated analyser", "Daily QC run")
        Assert.Contains("ShowError('Info','Saved successfully');", page.Html)
        Assert.False(page.Lists("A1"))
        ' The result is closed with the signed-in user U1, the session's hospital H1 and the
        ' loopback address of the client.
        Assert.Equal("U1|H1|127.0.0.1", CStr(Scalar("SELECT closeduscode || '|' || mhcode || '|' || ip FROM lab_retest_result WHERE pt_no = 'A1'")))
        page.PostBack("__EVENTTARGET", "btnPrevious")
        Assert.True(page.Lists("A1"))
        Assert.Contains(">Recalibrated analyser</textarea>", page.Html)
        Assert.Contains(">Daily QC run</textarea>", page.Html)
    End Sub

    <Fact>
    Public Sub ClearBringsTheWorkingListBackAfterViewPrevious()
        page.PostBack("__EVENTTARGET", "btnPrevious")
        ' Clear leaves View Previous, so A1, which has no action, returns to the list and C1
        ' leaves it.
        page.PostBack("btnReset", " Clear [Alt+C]")
        Assert.True(page.Lists("A1"))
        Assert.False(page.Lists("C1"))
    End Sub

    <Fact>
    Public Sub CloseHasTheBrowserCloseTheWindow()
        page.PostBack("btnClose", " Close [Alt+O]")
        Assert.Contains("window.close();", page.Html)
    End Sub

    <Fact>
    Public Sub ABadFromOrToDateWarnsAndClearsTheList()
        ' The day 32 and month 13 fail the dd/MM/yyyy parse, so the page warns about the from date
        ' and shows no rows.
        page.PostBack("txtFrmDate", "32/13/2026", "btnShow", " Search [Alt+R]")
        Assert.Contains("ShowError('Warning','Invalid from date');", page.Html)
        Assert.False(page.Lists("A1"))
        ' Today's date is valid but written as yyyy-MM-dd, so only the to date is rejected.
        page.PostBack("txtFrmDate", DaysBack(5), "txtToDate", Today.ToString("yyyy-MM-dd"), "btnShow", " Search [Alt+R]")
        Assert.Contains("ShowError('Warning','Invalid To date');", page.Html)
        Assert.False(page.Lists("A1"))
    End Sub

    <Fact>
    Public Sub OnlyTheCorrectiveActionIsRequired()
        ' A corrective action of spaces alone counts as blank, and the DBNull shows that nothing
        ' was written.
        page.Save("A1", "  ", "Daily QC run")
        Assert.Contains("ShowError('Warning','Corrective action cannot be blank');", page.Html)
        Assert.IsType(Of DBNull)(Scalar("SELECT correctiveaction FROM lab_retest_result WHERE pt_no = 'A1'"))
        page.Save("A1", "Recalibrated analyser", "")
        Assert.Contains("ShowError('Info','Saved successfully');", page.Html)
        ' In PostgreSQL, || with NULL gives NULL. The result ending in "|" therefore shows that
        ' the empty preventive action was stored as an empty string, not NULL.
        Assert.Equal("Recalibrated analyser|", CStr(Scalar("SELECT correctiveaction || '|' || preventiveaction FROM lab_retest_result WHERE pt_no = 'A1'")))
    End Sub

    <Fact>
    Public Sub ASaveThatMatchesNoResultFailsAndIsLogged()
        Dim logFile As String = Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/error.log")
        ' The test records the log's length before the save so that only text written by this test
        ' is searched. The length is 0 when the file does not exist yet.
        Dim logLength As Long = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
        ' A1 was listed with bmc_cnt '1'. After this change the save's keys match no row, so the
        ' update reports False.
        Scalar("UPDATE lab_retest_result SET bmc_cnt = '2' WHERE pt_no = 'A1'")
        page.Save("A1", "Recalibrated analyser", "Daily QC run")
        Assert.Contains("ShowError('Warning','Updation failed');", page.Html)
        Assert.Contains("Updation failed @ DAL", File.ReadAllText(logFile).Substring(CInt(logLength)))
    End Sub

    <Fact>
    Public Sub ASaveUnderViewPreviousReloadsViewPrevious()
        page.PostBack("__EVENTTARGET", "btnPrevious")
        ' Saving while View Previous is shown reloads that list, so C1 stays and A1 does not
        ' appear.
        page.Save("C1", "Recollected and rerun", "Daily QC")
        Assert.Contains("ShowError('Info','Saved successfully');", page.Html)
        Assert.True(page.Lists("C1"))
        Assert.False(page.Lists("A1"))
    End Sub

    <Fact>
    Public Sub TextOverThirtyCharactersIsCutWithTheWholeTextInTheTitle()
        ' The name is 39 characters long, so the page cuts it to its first 30 characters followed
        ' by "...". The title keeps the whole name after a leading space.
        Dim name As String = "Parvathy Lakshmi Narayanan Pillai Kutty"
        AddResult("D1", 3, name:=name)
        page.PostBack("btnShow", " Search [Alt+R]")
        Assert.Contains("title=' " & name & "'>", page.Html)
        Assert.Contains(" " & name.Substring(0, 30) & "...</span>", page.Html)
    End Sub
End Class
