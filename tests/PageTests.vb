Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports Xunit

' The page's jobs, through the page that start.sh serves.
Public Class PageTests
    Private Const PageUrl As String = "http://127.0.0.1:8080/Inventory/Report/CRPrintBarcode.aspx"
    Private objDB As New CDBUtil

    ' The page's answer as text, and the lines that pdftotext reads in it.
    Private Function Fetch(ByVal query As String, ByRef lines As String()) As String
        Dim pdf As String = Path.GetTempFileName
        Dim body As Byte() = New WebClient().DownloadData(PageUrl & query)
        File.WriteAllBytes(pdf, body)
        ' "-q" silences messages and "-" sends the extracted text to standard output, which is
        ' read in full.
        Dim pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", "-q " & pdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Splitting on line feeds and form feeds (page breaks) and dropping empty entries leaves
        ' only the text lines, so a PDF without text gives an empty array.
        lines = pdftotext.StandardOutput.ReadToEnd.Split({vbLf, vbFormFeed}, StringSplitOptions.RemoveEmptyEntries)
        ' Waiting only after the output is read means a full output pipe cannot block pdftotext.
        pdftotext.WaitForExit()
        ' The body is decoded as text so the test can match either a PDF header or an HTML error
        ' page.
        Return Text.Encoding.UTF8.GetString(body)
    End Function

    <Fact>
    Public Sub LabelSheetPairsEachLabelQtyTimesAndDropsTheTable()
        ' The connection string is read directly from the first connectionStrings entry in the
        ' Web.config beside the test binaries, not through CDBUtil.EstablishConnection, which
        ' reads the web configuration.
        Dim cnn As New MySqlConnection(XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Web.config")).<connectionStrings>.<add>.@connectionString)
        cnn.Open()
        ' labels.sql creates test_labels, the table the page reads.
        objDB.sqlExecute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "labels.sql")), cnn)
        Dim lines As String() = Nothing
        Assert.StartsWith("%PDF", Fetch("?dummyTabaleBarcodeInfo=test_labels&LangID=1&StaffID=2", lines))
        Assert.Equal(2, lines.Length)
        Dim labelA As String = "PA Product A A2 4006381333931 1,234.50 Test Supplier Test Company"
        ' Each text line holds two labels; label A fills both halves of the first line and the
        ' first half of the second, and label B follows it.
        Assert.Matches("^" & labelA & ".* DOC-A LOT-A " & labelA & ".* DOC-A LOT-A$", lines(0))
        Assert.Matches("^" & labelA & ".* LOT-A PB Product B B2 8850000000010 99.00 ", lines(1))
        ' After the page answers, test_labels must no longer exist, because the page drops it.
        Assert.Equal(0, objDB.List("SHOW TABLES LIKE 'test_labels'", cnn).Rows.Count)
        cnn.Close()
    End Sub

    <Fact>
    Public Sub NoTableNameGivesAPdfWithNoLabels()
        Dim lines As String() = Nothing
        ' With no table named, the answer is still a PDF, but it has no lines of text.
        Assert.StartsWith("%PDF", Fetch("", lines))
        Assert.Empty(lines)
    End Sub

    <Fact>
    Public Sub MissingTableGivesTheErrorInResultText()
        Dim lines As String() = Nothing
        Dim body As String = Fetch("?dummyTabaleBarcodeInfo=no_such_table", lines)
        Assert.StartsWith("<!DOCTYPE html>", body)
        ' An unknown table yields an HTML page whose resultText div shows the MySqlException text
        ' naming the table.
        Assert.Matches("<div id=""resultText"">MySql.Data.MySqlClient.MySqlException[^<]*no_such_table", body)
    End Sub

    <Fact>
    Public Sub PaperSizeOfTheDefaultPrinter()
        Dim page As New Inventory_Report_CRPrintBarcode
        ' A4 is given in hundredths of an inch, 826 × 1169.
        Dim a4 As System.Drawing.Printing.PaperSize = page.getPaperSize("A4")
        Assert.Equal({"A4", "826", "1169"}, {a4.PaperName, a4.Width.ToString, a4.Height.ToString})
        ' Appending "" turns a missing name into "", so this check passes when an unknown paper
        ' name gives either a null or an empty PaperName.
        Assert.Equal("", page.getPaperSize("SYN").PaperName & "")
    End Sub
End Class
