''' <summary>
''' What the page does, over HTTP against the site that ./run.sh test starts, with rows in the
''' categories TSTCAT and TSTCA2 that each test inserts and removes itself.
''' </summary>
Public Class SalesPositionTests
    Implements IDisposable

    Const PageUrl As String = "http://127.0.0.1:8080/salesposition.aspx"
    Shared ReadOnly SiteDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src")
    Shared ReadOnly LogFile As String = Path.Combine(SiteDir, "App_Data", "ErrorLog.txt")
    ''' <summary>
    ''' Reads the connection string the site's data layer looks up by the same name, so the tests
    ''' insert into the very database the page queries; First throws if Web.config has no such
    ''' entry.
    ''' </summary>
    Shared ReadOnly ConnectionString As String = XDocument.Load(Path.Combine(SiteDir, "Web.config")).Descendants("add").First(Function(x) x.@name = "PharmacyStore").@connectionString

    Public Sub New()
        ' Clears any TST rows left by an earlier run that stopped before Dispose, so the inserts
        ' below cannot collide with old keys.
        Dispose()
        ' The 20-character name of TST1 shows the page's cut to 16, TST2 gets no stock rows so its
        ' QOH and Pharmacy come out 0, and TST3 sits in TSTCA2 to prove the category filter.
        Sql("INSERT INTO item VALUES ('TST1', 'ABCDEFGHIJKLMNOPQRST', 'TSTCAT'), ('TST2', 'NO STOCK', 'TSTCAT'), ('TST3', 'OTHER CATEGORY', 'TSTCA2')")
        Sql("INSERT INTO store_stock VALUES ('TST1', 5), ('TST3', 1)")
        Sql("INSERT INTO pharmacy_stock VALUES ('TST1', 3), ('TST3', 1)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Item goes last, after every table whose rows carry its it_code.
        For Each strTable As String In {"store_issue", "pharmacy_sale", "store_stock", "pharmacy_stock", "item"}
            ' Any item code starting with TST is removed, not only the three inserted here.
            Sql("DELETE FROM " + strTable + " WHERE it_code LIKE 'TST%'")
        Next
    End Sub

    <Fact>
    Public Sub OpenPage_ShowsTodayAndTheParameterDayCounts()
        Dim strHtml As String = New WebClient().DownloadString(PageUrl)
        Assert.Matches("id=""txtCategory"" oninput=""[^""]*hidCategoryCode[^""]*= this.value;""", strHtml)
        Assert.Equal(DateTime.Now.ToString("dd/MM/yyyy"), FieldValue(strHtml, "txtDate"))
        ' These must match the store_parameter row the test below restores as 7, 15 and 30.
        Assert.Equal({"7", "15", "30"}, {FieldValue(strHtml, "txtMinimum"), FieldValue(strHtml, "txtMedium"), FieldValue(strHtml, "txtMaximum")})
    End Sub

    <Fact>
    Public Sub PharmacySales_CountEachWindowAndReorderAtTheCheckedLevel()
        AddMovements("pharmacy_sale", "sal_date", "sal_qty")
        ' ReOrder is the window sum less the QOH column, not the pharmacy stock: 63 - 5 = 58,
        ' where 63 - 3 would give 60.
        AssertWindows(Rows(Show("ReorderLevel=radMaximum")), "58")
    End Sub

    <Fact>
    Public Sub PharmacyIssue_CountsEachWindowOfStoreIssues()
        AddMovements("store_issue", "sin_date", "sin_qty")
        ' A cmbSalesPosition of 2 switches the source to store issues; the same movements give the
        ' same windows, and the medium level reorders 15 - 5 = 10.
        AssertWindows(Rows(Show("cmbSalesPosition=2", "ReorderLevel=radMedium")), "10")
    End Sub

    <Fact>
    Public Sub ReOrder_IsBlankAtOrBelowQohAndWhenNoLevelIsChecked()
        Sql("INSERT INTO pharmacy_sale (it_code, sal_date, sal_qty) VALUES ('TST1', '2026-06-15', 5)")
        ' A minimum window of 5 against a QOH of 5 leaves nothing to reorder, so the cell is
        ' blank.
        Assert.Equal("", Rows(Show("ReorderLevel=radMinimum"))("ABCDEFGHIJKLMNOP")(5))
        Sql("INSERT INTO pharmacy_sale (it_code, sal_date, sal_qty) VALUES ('TST1', '2026-06-14', 4)")
        ' The added 4 lifts the window to 9, and 9 - 5 = 4.
        Assert.Equal("4", Rows(Show("ReorderLevel=radMinimum"))("ABCDEFGHIJKLMNOP")(5))
        ' Posting no ReorderLevel field at all leaves every ReOrder cell blank.
        Assert.All(Rows(Show()).Values, Sub(arrRow) Assert.Equal("", arrRow(5)))
    End Sub

    <Fact>
    Public Sub Show_WithoutCategory_WarnsAndListsNothing()
        Sql("INSERT INTO pharmacy_sale (it_code, sal_date, sal_qty) VALUES ('TST1', '2026-06-15', 5)")
        ' Only the text box is emptied while hidCategoryCode still holds TSTCAT, so the warning
        ' depends on the visible text.
        Dim strHtml As String = Show("txtCategory=")
        Assert.Contains("ShowError('Warning','Please Select a Category ');", strHtml)
        Assert.Empty(Rows(strHtml))
    End Sub

    <Fact>
    Public Sub Show_WithBadDayCountOrDate_ReportsAndLogsTheFailure()
        ' Remembers where the log ended so that only what this request writes is searched.
        Dim lngLogLength As Long = If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
        Assert.Contains("ShowError('Warning','Failed to load List ');", Show("txtMinimum=abc"))
        Dim strEntry As String = File.ReadAllText(LogFile).Substring(CInt(lngLogLength))
        Assert.Contains("Method : btnShow_Click , Exception: Input string was not in a correct format", strEntry)
        ' The page reads the date as dd/MM/yyyy, so the ISO form fails with the same warning.
        Assert.Contains("ShowError('Warning','Failed to load List ');", Show("txtDate=2026-06-15"))
    End Sub

    <Fact>
    Public Sub OpenPage_WithoutParameterRow_ReportsAndLogsTheFailure()
        Sql("DELETE FROM store_parameter")
        Try
            Dim lngLogLength As Long = If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
            ' On a plain GET the failure is reported as an Error, where the postbacks above report
            ' a Warning.
            Assert.Contains("ShowError('Error','Failed to load List ');", New WebClient().DownloadString(PageUrl))
            Assert.Contains("Method : FillDetails", File.ReadAllText(LogFile).Substring(CInt(lngLogLength)))
        Finally
            ' Restores the row the other tests depend on, even when an assert above fails.
            Sql("INSERT INTO store_parameter VALUES (7, 15, 30)")
        End Try
    End Sub

    <Fact>
    Public Sub Print_PrintsInTheBrowserWithoutPostback()
        ' Returning false keeps the click in the browser, so the form is never posted.
        Assert.Matches("name=""btnPrint""[^>]* onclick=""window.print\(\); return false;""", New WebClient().DownloadString(PageUrl))
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindowWithoutPostback()
        Assert.Matches("name=""btnClose""[^>]* onclick=""window.close\(\); return false;""", New WebClient().DownloadString(PageUrl))
    End Sub

    ''' <summary>
    ''' Movements of TST1 around 15/06/2026 with the day counts 7, 15 and 30: the minimum window
    ''' takes 1 + 2, the medium 3 + 4 + 8, the maximum 15 + 16 + 32; the rest fall outside every
    ''' window. TST2 moves 7 inside all three, TST3 is of another category.
    ''' </summary>
    Private Sub AddMovements(ByVal strTable As String, ByVal strDate As String, ByVal strQty As String)
        ' Windows end on 15/06 and reach back the day count in days, both ends included: 08/06 for
        ' 7 gives 1 + 2 = 3, 31/05 for 15 gives 15, 16/05 for 30 gives 63; 07/06, 15/05 and 16/06
        ' show where each window stops.
        Sql("INSERT INTO " + strTable + " (it_code, " + strDate + ", " + strQty + ") VALUES " +
            "('TST1', '2026-06-15', 1), ('TST1', '2026-06-08', 2), ('TST1', '2026-06-07', 4), ('TST1', '2026-05-31', 8), " +
            "('TST1', '2026-05-30', 16), ('TST1', '2026-05-16', 32), ('TST1', '2026-05-15', 64), ('TST1', '2026-06-16', 128), " +
            "('TST2', '2026-06-10', 7), ('TST3', '2026-06-10', 7)")
    End Sub

    ''' <summary>
    ''' The rows AddMovements leads to: TST1 (name cut to 16) with stock 5 and 3 and the windows 3, 15
    ''' and 63, TST2 with no stock row, and TST3 left out; strReOrder is TST1's for the checked level.
    ''' </summary>
    Private Shared Sub AssertWindows(ByVal dicRows As Dictionary(Of String, String()), ByVal strReOrder As String)
        Assert.Equal(2, dicRows.Count)
        Assert.Equal({"5", "3", "3", "15", "63", strReOrder}, dicRows("ABCDEFGHIJKLMNOP"))
        ' With no stock, TST2 reorders its whole window of 7 whatever the level.
        Assert.Equal({"0", "0", "7", "7", "7", "7"}, dicRows("NO STOCK"))
    End Sub

    ''' <summary>
    ''' Posts btnShow as the browser does, with the view state of a fresh GET, category TSTCAT, the
    ''' date 15/06/2026 and the day counts 7, 15 and 30, each field overridden by "name=value".
    ''' </summary>
    Private Function Show(ByVal ParamArray arrFields() As String) As String
        Using wc As New WebClient
            ' The fresh GET supplies the view state and event validation values without which
            ' ASP.NET rejects the posted event.
            Dim strPage As String = wc.DownloadString(PageUrl)
            Dim nvcForm As New NameValueCollection From {
                {"__VIEWSTATE", FieldValue(strPage, "__VIEWSTATE")}, {"__EVENTVALIDATION", FieldValue(strPage, "__EVENTVALIDATION")},
                {"txtCategory", "TSTCAT"}, {"hidCategoryCode", "TSTCAT"}, {"cmbSalesPosition", "1"}, {"txtDate", "15/06/2026"},
                {"txtMinimum", "7"}, {"txtMedium", "15"}, {"txtMaximum", "30"}, {"btnShow", "Show"}}
            For Each strField As String In arrFields
                ' Only the text before and after the first "=" counts, so a value holding "="
                ' would be cut, and "name=" sends an empty value.
                nvcForm(strField.Split("="c)(0)) = strField.Split("="c)(1)
            Next
            Return Encoding.UTF8.GetString(wc.UploadValues(PageUrl, nvcForm))
        End Using
    End Function

    Private Shared Function FieldValue(ByVal strHtml As String, ByVal strId As String) As String
        ' The id must come before value in the same tag; when nothing matches, the empty group
        ' yields "".
        Return Regex.Match(strHtml, "id=""" + strId + """[^>]* value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The listed rows by medicine name, each with QOH, Pharmacy, Minimum, Medium, Maximum, ReOrder.</summary>
    Private Shared Function Rows(ByVal strHtml As String) As Dictionary(Of String, String())
        ' Without Singleline the dot stops at line breaks, so each row and cell must sit on one
        ' line; the first cell becomes the key, and two rows with the same name would make
        ' ToDictionary throw.
        Return Regex.Matches(strHtml, "<tr class=""item"">(.*?)</tr>").Cast(Of Match)().
            Select(Function(m) Regex.Matches(m.Groups(1).Value, "<td>(.*?)</td>").Cast(Of Match)().Select(Function(c) c.Groups(1).Value).ToArray()).
            ToDictionary(Function(arr) arr(0), Function(arr) arr.Skip(1).ToArray())
    End Function

    Private Shared Sub Sql(ByVal strSql As String)
        ' Opens a connection for each statement and runs the text as given, with no parameters.
        Using cn As New NpgsqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New NpgsqlCommand(strSql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
