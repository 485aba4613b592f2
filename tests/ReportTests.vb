''' <summary>
''' Drives the running site over HTTP as a user does, signed in through the sign-in stand-in, with rows
''' of its own in PostgreSQL. The tests of this class run one at a time.
''' </summary>
Public Class ReportTests
    Private Const Site As String = "http://127.0.0.1:8080"
    Private Const Database As String = "Host=127.0.0.1;Database=pharmacy;Username=pharmacy;Password=pharmacy"
    ''' <summary>
    ''' The path climbs four folders up from the test output to the site's src/App_Data, where the
    ''' tests read the site's error log.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/Error.log")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with no T1 or T2 bills and
    ''' exactly one hospital. Its 2 decimals give the 12.50 and 1.00 amounts that the assertions
    ''' expect.
    ''' </summary>
    Public Sub New()
        Execute("DELETE FROM PharmacyBill WHERE PHCode IN ('T1', 'T2'); DELETE FROM Hospital;" &
                "INSERT INTO Hospital (HospitalName, Address, Phone, HospitalDecimal) VALUES ('Test Hospital', '1 Main Road', '555 0100', 2)")
    End Sub

    ' Runs the SQL with the values as its parameters @p0, @p1 and so on.
    Private Shared Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        ' Each call opens and closes its own connection, so every statement is committed before
        ' the site reads it.
        Using connection As New NpgsqlConnection(Database)
            connection.Open()
            Dim command As New NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                ' The name "p0" binds to @p0 in the SQL, so values map by position.
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub AddBill(ByVal billNo As String, ByVal phCode As String, ByVal head As String, ByVal billDate As Date, ByVal cancelledDate As Date?)
        ' The VALUES are positional, in the column order BillNo, PHCode, Head, BillType,
        ' PatientNo, BillDate, Amount, Cancelled, CancelledDate, CancelledBy. PatientNo is "P"
        ' plus the bill number, so TB1 gets PTB1. A Nothing cancelled date is stored as NULL,
        ' which the report shows as 00/00/0000.
        Execute("INSERT INTO PharmacyBill VALUES (@p0, @p1, @p2, 'OP', 'P' || @p0, @p3, 12.5, true, @p4, 'clerk')", billNo, phCode, head, billDate, If(cancelledDate, CObj(DBNull.Value)))
    End Sub

    ' Signs in as the user of pharmacy T1 and follows the way back to the report.
    Private Shared Function Report(ByVal query As String, Optional ByVal userName As String = "ADMIN USER") As String
        Dim form As New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserName", userName}, {"PHCode", "T1"}})
        Dim back As String = Uri.EscapeDataString("/Pharmacy/PrintCancelledBill.aspx?" & query)
        ' Each call uses a fresh HttpClient and so a fresh session. The client's default handler
        ' keeps the session cookie and follows the sign-in page's redirect, so the text returned
        ' is the report.
        Return New HttpClient().PostAsync(Site & "/Login.aspx?ReturnUrl=" & back, form).Result.Content.ReadAsStringAsync().Result
    End Function

    ' The page's text with the tags taken out and the whitespace folded.
    Private Shared Function Text(ByVal html As String) As String
        ' Tags become spaces, so "<td>1</td><td>TB1</td>" reads " 1 TB1 " and adjacent cells stay
        ' apart. Entities are left as written.
        Return Regex.Replace(Regex.Replace(html, "<[^>]*>", " "), "\s+", " ")
    End Function

    <Fact>
    Public Sub ReportListsThePharmacysCancelledBillsPerHead()
        AddBill("TB1", "T1", "CASH SALE", #11/5/2026#, #11/6/2026#)
        AddBill("TB2", "T1", "CREDIT", #11/6/2026#, Nothing)
        AddBill("TB3", "T1", "CASH SALE", #11/7/2026#, #11/8/2026#)
        AddBill("TB4", "T2", "CASH SALE", #11/7/2026#, #11/8/2026#)
        ' TB5 takes the default for Cancelled, so it must not be listed.
        Execute("INSERT INTO PharmacyBill (BillNo, PHCode, Head, BillType, PatientNo, BillDate, Amount) VALUES ('TB5', 'T1', 'CASH SALE', 'OP', 'P5', '2026-11-07', 1)")

        Dim page As String = Text(Report("fdate=01/11/2026&tdate=30/11/2026"))

        Assert.Contains("Test Hospital 1 Main Road Phone: 555 0100", page)
        Assert.Contains("From: 01/11/2026 To: 30/11/2026 Printed on: " & Date.Today.ToString("dd/MM/yyyy") & " by Admin User", page)
        ' Rows are grouped under their head in title case, and the running number goes on from 1
        ' to 3 across groups.
        Assert.Contains("Type:Cash Sale 1 TB1 OP PTB1 06/11/2026 clerk 12.50 2 TB3 OP PTB3 08/11/2026 clerk 12.50 Type:Credit 3 TB2 OP PTB2 00/00/0000 clerk 12.50", page)
        Assert.DoesNotContain("TB4", page)
        Assert.DoesNotContain("TB5", page)
    End Sub

    <Fact>
    Public Sub RangeWithNoBillsSaysSo()
        AddBill("TB1", "T1", "CASH SALE", #11/5/2026#, #11/6/2026#)
        Assert.Contains("No Cancelled Bills", Report("fdate=01/10/2026&tdate=31/10/2026"))
    End Sub

    <Fact>
    Public Sub EmptyFromDateListsTheBillsUpToTheToDate()
        AddBill("TB1", "T1", "CASH SALE", #1/5/2001#, #1/6/2001#)
        AddBill("TB2", "T1", "CASH SALE", #12/5/2026#, #12/6/2026#)
        ' An empty fdate leaves the start of the range open: the 2001 bill appears, and the one
        ' after tdate does not.
        Dim page As String = Report("fdate=&tdate=30/11/2026")
        Assert.Contains("TB1", page)
        Assert.DoesNotContain("TB2", page)
    End Sub

    <Fact>
    Public Sub RequestWithNoSessionEndsAtSignIn()
        Dim response = New HttpClient().GetAsync(Site & "/Pharmacy/PrintCancelledBill.aspx?fdate=01/11/2026").Result
        Assert.Equal("/Login.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        ' RequestMessage holds the request after redirects, so this is the sign-in URL. UrlEncode
        ' writes slashes as %2f.
        Assert.Contains("ReturnUrl=%2fPharmacy%2fPrintCancelledBill.aspx", response.RequestMessage.RequestUri.Query)
    End Sub

    <Fact>
    Public Sub NoHospitalIsLoggedAndThePageStillRenders()
        Execute("DELETE FROM Hospital")
        ' Only the log text added after this length is checked.
        Dim logged As Long = If(IO.File.Exists(LogFile), New IO.FileInfo(LogFile).Length, 0)

        Dim page As String = Report("fdate=01/11/2026&tdate=30/11/2026")

        Assert.Contains("<div id=""PrintAreaDiv""", page)
        Assert.DoesNotContain("Printed on", page)
        Assert.Contains("ArgumentOutOfRangeException", IO.File.ReadAllText(LogFile).Substring(logged))
    End Sub

    <Fact>
    Public Sub QueryValuesAreWrittenHtmlEncoded()
        Dim page As String = Report("Page=" & Uri.EscapeDataString("p""&1") & "&fdate=" & Uri.EscapeDataString("f""&2") & "&tdate=" & Uri.EscapeDataString("t""&3"))
        Assert.Contains("<meta name=""page"" content=""p&quot;&amp;1"" />", page)
        Assert.Contains("From: f&quot;&amp;2", page)
        Assert.Contains("To: t&quot;&amp;3", page)
    End Sub

    <Fact>
    Public Sub StoredValuesAreWrittenHtmlEncoded()
        ' If these values were written raw, Text would strip "<1>" as a tag, so the encoded forms
        ' are what the assertions below match.
        Execute("INSERT INTO PharmacyBill VALUES ('TB<1>', 'T1', 'CASH & CARRY', 'OP', 'P<1>', '2026-11-07', 1, true, '2026-11-08', 'R&D')")
        Dim page As String = Text(Report("fdate=01/11/2026&tdate=30/11/2026", "LAB & STORE"))
        Assert.Contains("by Lab &amp; Store", page)
        Assert.Contains("Type:Cash &amp; Carry 1 TB&lt;1&gt; OP P&lt;1&gt; 08/11/2026 R&amp;D 1.00", page)
    End Sub
End Class
