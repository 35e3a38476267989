Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Web.Configuration
Imports System.IO
Imports System.Globalization
Imports System.Drawing.Printing
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage


Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Imports ClsWebInventory

''' <summary>
''' Builds a PDF of barcode labels from a temporary database table named in the query string, and
''' sends it as the whole response. Page_Init resolves the report template path before Page_Load
''' runs. Page_Load opens the MySQL connection, reads the numeric parameters, and calls
''' GenarateDataset, which joins the temporary table to product, current price, supplier and company
''' data, lays the labels out two per row, and then drops the table. Page_Load binds the result to
''' the Crystal report, exports it to a uniquely named file under App_Data/Temp, streams that file,
''' and deletes it. The objCnn and cr fields are shared across these events, and Page_Unload closes
''' both.
''' </summary>
Public Class Inventory_Report_CRPrintBarcode
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Viewer control declared on the page markup; the PDF export below does not use it.
    ''' </summary>
    Protected WithEvents CrReport As CrystalDecisions.Web.CrystalReportViewer
    ''' <summary>
    ''' Page element that receives the full exception text when anything in Page_Load fails, so
    ''' errors show on the page instead of a PDF.
    ''' </summary>
    Protected WithEvents resultText As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Supplies the connection through EstablishConnection and runs the query and DROP statements
    ''' in GenarateDataset.
    ''' </summary>
    Private objDB As New CDBUtil
    ''' <summary>
    ''' Opened in Page_Load, used by GenarateDataset for both the query and the DROP, and closed in
    ''' Page_Unload.
    ''' </summary>
    Private objCnn As New MySqlConnection
    Private docData As POSInventoryPOROModule.Document_Data
    Private objInv As POSInventoryPOROModule.POSInventoryPOROModule
    ''' <summary>
    ''' Keeps the timestamp in the export file name made of the same ASCII digits whatever the
    ''' server culture is.
    ''' </summary>
    Private InvC As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' These defaults stay in effect whenever the matching query-string value is missing or not
    ''' numeric.
    ''' </summary>
    Private InvId As Integer = 1
    Private langID As Integer = 1
    Private staffID As Integer = 2
    Private staffRoleID As Integer = 2

    Private ListLangData As New List(Of Language_Data)

    Private pms_url As String = ""

    Private msgSave As String = ""
    Private msgApprove As String = ""
    Private msgCancel As String = ""
    Private msgDelete As String = ""

    Private ReceiveSetting As New PropertyValue_Data
    Dim crPath As String = ""
    ''' <summary>
    ''' Loaded in Page_Load and released in Page_Unload, so it must stay a field rather than a
    ''' local.
    ''' </summary>
    Private cr As New ReportDocument
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Server.MapPath needs the request context, so the template path is resolved here,
        ' relative to this page's folder, before Page_Load loads it.
        crPath = Server.MapPath("..\Report" & "\CrDRAVADORProductBarcode" & ".rpt")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            objCnn = objDB.EstablishConnection
            '_________ Receive Parameter _________'
            If (Request.QueryString("LangID") IsNot Nothing) And IsNumeric(Request.QueryString("LangID")) Then
                langID = Request.QueryString("LangID")
            End If

            If (Request.QueryString("StaffID") IsNot Nothing) And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = Request.QueryString("StaffID")
            End If

            If (Request.QueryString("StaffRoleID") IsNot Nothing) And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = Request.QueryString("StaffRoleID")
            End If
            ' InvenID is appended as received, without the numeric check applied to the other
            ' three values.
            pms_url = "&LangID=" & langID & _
                                "&StaffID=" & staffID & _
                                "&StaffRoleID=" & staffRoleID & _
                                "&InvenID=" & Request.QueryString("InvenID")

            ' Exports are written under App_Data, and the folder is created on first use so the
            ' Export call has somewhere to write.
            Dim path As String = Server.MapPath("~/App_Data//Temp")
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If

            Dim ds As DataSet
            ' GenarateDataset returns an empty table with the full column layout when the table
            ' name is missing or rejected, so the report still loads and exports.
            ds = GenarateDataset(Request.QueryString("dummyTabaleBarcodeInfo"))

            ' The data source must be set after Load and before Export; SetDataSource binds the
            ' dtBarcodeDetail table to the template.
            cr.Load(crPath)
            cr.SetDataSource(ds)

            Dim file As String
            Dim printerPS As New PrintDocument
            ' Sets a named printer only so that its driver's paper list can be searched for the
            ' label size; nothing is sent to that printer.
            printerPS.PrinterSettings.PrinterName = "PDF-XChange Printer 2012"
            For i As Integer = 0 To printerPS.PrinterSettings.PaperSizes.Count - 1
                ' Looks for the driver-defined paper by name. If no entry matches, the report
                ' keeps the paper size stored in the template.
                If printerPS.PrinterSettings.PaperSizes(i).PaperName = "SYN" Then
                    ' The public Kind property reports Custom for sizes outside its known range,
                    ' so the private kind field is read through reflection to get the driver's raw
                    ' paper number. That number is then cast directly to the Crystal PaperSize
                    ' enum.
                    Dim rawKind As Integer = _
                        CType( _
                        printerPS.PrinterSettings.PaperSizes(i).GetType().GetField("kind", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(printerPS.PrinterSettings.PaperSizes(i)), _
                        Integer)
                    cr.PrintOptions.PaperSize = CType(rawKind, CrystalDecisions.Shared.PaperSize)
                    Exit For
                End If
            Next

            Dim exportOpts As New ExportOptions
            Dim diskOpts As New DiskFileDestinationOptions
            Dim formatOpts As New PdfRtfWordFormatOptions
            ' A timestamp plus a hyphen-free GUID gives each request its own file, so simultaneous
            ' prints never overwrite each other's PDF.
            file = path + "/PrintBarcode" + "_" + DateTime.Now.ToString("yyyyMMddHHmmss", InvC) + "_" + Guid.NewGuid.ToString("N") + ".pdf"

            diskOpts.DiskFileName = file
            ' Reuses the report's own ExportOptions object and overwrites its destination and
            ' format, so Export writes a PDF to disk.
            exportOpts = cr.ExportOptions
            With exportOpts
                .ExportDestinationType = ExportDestinationType.DiskFile
                .ExportFormatType = ExportFormatType.PortableDocFormat
                .DestinationOptions = diskOpts
                .FormatOptions = formatOpts
            End With
            cr.Export(exportOpts)

            Response.ContentType = "Application/pdf"
            ' The True argument reads the file into memory first, which is what allows the Delete
            ' on the next line to run before the response is sent.
            Response.WriteFile(file, True)
            System.IO.File.Delete(file)
            ' Ends the request right after the PDF bytes, so no page markup is appended to the
            ' file.
            Response.End()

        Catch ex As Exception
            ' A failure at any step, including connection, query, template load or export,
            ' replaces the PDF with the exception text on the page.
            resultText.InnerText = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Searches the default printer's paper list and returns the last entry whose name equals
    ''' sizeName. With no match, it returns a default-constructed PaperSize.
    ''' </summary>
    Public Function getPaperSize(ByVal sizeName As String) As System.Drawing.Printing.PaperSize
        Dim paperInfo As New System.Drawing.Printing.PaperSize
        Dim printerPS As New PrintDocument
        For i As Integer = 0 To printerPS.PrinterSettings.PaperSizes.Count - 1
            If printerPS.PrinterSettings.PaperSizes(i).PaperName = sizeName Then
                paperInfo = printerPS.PrinterSettings.PaperSizes(i)
            End If
        Next
        Return paperInfo
    End Function
    ''' <summary>
    ''' Returns a one-table DataSet in which each row carries two labels: the plain columns hold the
    ''' left label and the _2 columns the right one. Each source row produces as many labels as its
    ''' qty value.
    ''' </summary>
    Public Function GenarateDataset(ByVal dummyTabaleBarcodeInfo As String) As DataSet
        Dim dsReport As New DataSet
        Dim dtReportDetails As New DataTable
        ' The two image columns in each set are part of the layout the report expects; this method
        ' never fills them, so they stay null.
        dtReportDetails.Clear()
        dtReportDetails.TableName = "dtBarcodeDetail"
        dtReportDetails.Columns.Add("ProductID", GetType(String))
        dtReportDetails.Columns.Add("MaterialID", GetType(String))
        dtReportDetails.Columns.Add("ProductSupplierID", GetType(String))
        dtReportDetails.Columns.Add("CompanyID", GetType(String))
        dtReportDetails.Columns.Add("ProductCode", GetType(String))
        dtReportDetails.Columns.Add("ProductName1", GetType(String))
        dtReportDetails.Columns.Add("ProductName2", GetType(String))
        dtReportDetails.Columns.Add("ProductBarcode", GetType(String))
        dtReportDetails.Columns.Add("ProductPrice", GetType(String))
        dtReportDetails.Columns.Add("BarcodeProductType", GetType(Integer))
        dtReportDetails.Columns.Add("BarcodeProductTypeName", GetType(String))
        dtReportDetails.Columns.Add("SupplierName", GetType(String))
        dtReportDetails.Columns.Add("SupplierInfo", GetType(String))
        dtReportDetails.Columns.Add("CompanyName", GetType(String))
        dtReportDetails.Columns.Add("CompanyAddress", GetType(String))
        dtReportDetails.Columns.Add("ProductTypeText", GetType(String))
        dtReportDetails.Columns.Add("BarcodeAmount", GetType(String))
        dtReportDetails.Columns.Add("BarcodeUnit", GetType(String))
        dtReportDetails.Columns.Add("BarcodeReferenceNumber", GetType(String))
        dtReportDetails.Columns.Add("DocumentNumber", GetType(String))
        dtReportDetails.Columns.Add("LotNumber", GetType(String))

        dtReportDetails.Columns.Add("NewBarcode", GetType(Byte()))
        dtReportDetails.Columns.Add("NewBarcode2", GetType(Byte()))

        dtReportDetails.Columns.Add("ProductID_2", GetType(String))
        dtReportDetails.Columns.Add("MaterialID_2", GetType(String))
        dtReportDetails.Columns.Add("ProductSupplierID_2", GetType(String))
        dtReportDetails.Columns.Add("CompanyID_2", GetType(String))
        dtReportDetails.Columns.Add("ProductCode_2", GetType(String))
        dtReportDetails.Columns.Add("ProductName1_2", GetType(String))
        dtReportDetails.Columns.Add("ProductName2_2", GetType(String))
        dtReportDetails.Columns.Add("ProductBarcode_2", GetType(String))
        dtReportDetails.Columns.Add("ProductPrice_2", GetType(String))
        dtReportDetails.Columns.Add("BarcodeProductType_2", GetType(Integer))
        dtReportDetails.Columns.Add("BarcodeProductTypeName_2", GetType(String))
        dtReportDetails.Columns.Add("SupplierName_2", GetType(String))
        dtReportDetails.Columns.Add("SupplierInfo_2", GetType(String))
        dtReportDetails.Columns.Add("CompanyName_2", GetType(String))
        dtReportDetails.Columns.Add("CompanyAddress_2", GetType(String))
        dtReportDetails.Columns.Add("ProductTypeText_2", GetType(String))
        dtReportDetails.Columns.Add("BarcodeAmount_2", GetType(String))
        dtReportDetails.Columns.Add("BarcodeUnit_2", GetType(String))
        dtReportDetails.Columns.Add("BarcodeReferenceNumber_2", GetType(String))
        dtReportDetails.Columns.Add("DocumentNumber_2", GetType(String))
        dtReportDetails.Columns.Add("LotNumber_2", GetType(String))

        dtReportDetails.Columns.Add("NewBarcode_2", GetType(Byte()))
        dtReportDetails.Columns.Add("NewBarcode2_2", GetType(Byte()))

        ' The table name is concatenated into both the SELECT and the DROP, so only letters,
        ' digits, underscore, dollar and dot are accepted. Nothing or an empty string fails the
        ' match, because the pattern needs at least one character. Any failure returns the empty
        ' layout and leaves the table untouched.
        If Not Regex.IsMatch(If(dummyTabaleBarcodeInfo, ""), "^[A-Za-z0-9_$.]+$") Then
            dsReport.Tables.Add(dtReportDetails)
            Return dsReport
        End If

        Dim dt As New DataTable

        Dim sql As String = ""
        ' The temporary table must have MaterialID and qty columns. The inner joins keep only rows
        ' whose product is not deleted and has a sale-mode-1 price in effect now. A product with
        ' two such prices appears twice and so gets twice the labels.
        sql = "SELECT * FROM " + dummyTabaleBarcodeInfo + " m" & _
                " LEFT JOIN barcodedetail b ON m.MaterialID=b.MaterialID" & _
                " INNER JOIN products p  ON b.ProductID=p.ProductID AND p.Deleted=0" & _
                " INNER JOIN productprice pr ON p.ProductID=pr.ProductID AND pr.SaleMode=1 AND pr.FromDate <= NOW() AND pr.ToDate >= NOW() " & _
                " LEFT JOIN barcodesupplierinfo bs ON b.ProductSupplierID=bs.BarcodeSupplierID" & _
                " LEFT JOIN companyprofile cp ON b.CompanyID=cp.CompanyID"

        dt = objDB.List(sql, objCnn)

        ' nextRow and IsSecond change together and record whether the next label fills the left or
        ' the right half of a row. They carry over between source rows, so one output row can hold
        ' labels from two different products.
        Dim nextRow As Integer = 1
        Dim IsSecond As Boolean = False
        Dim rowNumber As Integer = 0

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                rowNumber = i + 1
                Dim Qty As Integer = 0
                ' qty must convert to Integer. A zero or negative qty makes the inner loop run no
                ' times, so that product prints no labels.
                Qty = CInt(dt.Rows(i).Item("qty"))
                For j As Integer = 1 To Qty
                    Dim drg As DataRow
                    ' A new row is created only for a left half; a right half writes into the row
                    ' left open by the previous label. Example: qty 3 then qty 2 gives labels A1
                    ' A2 A3 B1 B2 and rows (A1,A2), (A3,B1), (B2 alone).
                    If Not IsSecond Then
                        drg = dtReportDetails.NewRow
                    End If

                    If nextRow = 1 Then
                        If Not IsDBNull(dt.Rows(i).Item("ProductID")) Then
                            drg.Item("ProductID") = dt.Rows(i).Item("ProductID")
                        Else
                            ' Each null source column becomes an empty string, so the report never
                            ' sees null text in the left label.
                            drg.Item("ProductID") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("MaterialID")) Then
                            drg.Item("MaterialID") = dt.Rows(i).Item("MaterialID")
                        Else
                            drg.Item("MaterialID") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductSupplierID")) Then
                            drg.Item("ProductSupplierID") = dt.Rows(i).Item("ProductSupplierID")
                        Else
                            drg.Item("ProductSupplierID") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyID")) Then
                            drg.Item("CompanyID") = dt.Rows(i).Item("CompanyID")
                        Else
                            drg.Item("CompanyID") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductCode")) Then
                            drg.Item("ProductCode") = dt.Rows(i).Item("ProductCode")
                        Else
                            drg.Item("ProductCode") = ""
                        End If


                        If Not IsDBNull(dt.Rows(i).Item("ProductName1")) Then
                            drg.Item("ProductName1") = dt.Rows(i).Item("ProductName1")
                        Else
                            drg.Item("ProductName1") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("ProductName2")) Then
                            drg.Item("ProductName2") = dt.Rows(i).Item("ProductName2")
                        Else
                            drg.Item("ProductName2") = ""
                        End If

                        Dim barcodeData As String
                        Dim cleanBarcode As String
                        Dim barcodeAddOn As String
                        If Not IsDBNull(dt.Rows(i).Item("ProductBarcode")) Then
                            barcodeData = ""
                            cleanBarcode = ""
                            barcodeAddOn = ""
                            barcodeData = dt.Rows(i).Item("ProductBarcode")
                            ' Left keeps at most the first 12 characters and returns shorter
                            ' values whole; that text is passed to GenBarcode.EAN13, and its
                            ' result is what the label shows.
                            barcodeData = Microsoft.VisualBasic.Left(barcodeData, 12)
                            cleanBarcode = GenBarcode.EAN13(barcodeData)
                            barcodeAddOn = GenBarcode.barcodeAddOn("")
                            drg.Item("ProductBarcode") = cleanBarcode
                        Else
                            drg.Item("ProductBarcode") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductPrice")) Then
                            ' Formats with thousands separators and two decimals, for example
                            ' 1234.5 becomes "1,234.50", using the current culture's separator
                            ' characters.
                            drg.Item("ProductPrice") = Format(dt.Rows(i).Item("ProductPrice"), "#,##0.00")
                        Else
                            drg.Item("ProductPrice") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeProductType")) Then
                            drg.Item("BarcodeProductType") = dt.Rows(i).Item("BarcodeProductType")
                        Else
                            ' This column is typed Integer, so a missing value stays DBNull
                            ' instead of the empty string used for the text columns.
                            drg.Item("BarcodeProductType") = DBNull.Value
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeProductTypeName")) Then
                            drg.Item("BarcodeProductTypeName") = dt.Rows(i).Item("BarcodeProductTypeName")
                        Else
                            drg.Item("BarcodeProductTypeName") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("SupplierName")) Then
                            drg.Item("SupplierName") = dt.Rows(i).Item("SupplierName")
                        Else
                            drg.Item("SupplierName") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("SupplierInfo")) Then
                            drg.Item("SupplierInfo") = dt.Rows(i).Item("SupplierInfo")
                        Else
                            drg.Item("SupplierInfo") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyName")) Then
                            drg.Item("CompanyName") = dt.Rows(i).Item("CompanyName")
                        Else
                            drg.Item("CompanyName") = ""
                        End If

                        ' Joins the address parts with single spaces. CompanyAddress1 is kept as
                        ' stored, while Address2 and City lose all their inner spaces. The fixed
                        ' suffix is always added before the zipcode: for example "12 Main", "Soi
                        ' 5", "Bang Rak" and 10500 give "12 Main Soi5 BangRak", then the suffix,
                        ' then "10500".
                        Dim companyAddress As String = ""
                        If Not IsDBNull(dt.Rows(i).Item("CompanyAddress1")) Then
                            companyAddress = companyAddress & dt.Rows(i).Item("CompanyAddress1")
                        Else
                            companyAddress = companyAddress & ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyAddress2")) Then
                            companyAddress = companyAddress & " " & dt.Rows(i).Item("CompanyAddress2").ToString.Replace(" ", "")
                        Else
                            companyAddress = companyAddress & ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyCity")) Then
                            companyAddress = companyAddress & " " & dt.Rows(i).Item("CompanyCity").ToString.Replace(" ", "")
                        Else
                            companyAddress = companyAddress & ""
                        End If
                        companyAddress = companyAddress & " กทม."
                        If Not IsDBNull(dt.Rows(i).Item("CompanyZipcode")) Then
                            companyAddress = companyAddress & (" " & dt.Rows(i).Item("CompanyZipcode"))
                        Else
                            companyAddress = companyAddress & ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyAddress1")) Then
                            drg.Item("CompanyAddress") = companyAddress
                        Else
                            drg.Item("CompanyAddress") = ""
                        End If
                        ' Whatever the check above chose, this assignment stores the built string,
                        ' so a null CompanyAddress1 still yields the remaining parts and the
                        ' suffix.
                        drg.Item("CompanyAddress") = companyAddress


                        If Not IsDBNull(dt.Rows(i).Item("ProductTypeText")) Then
                            drg.Item("ProductTypeText") = dt.Rows(i).Item("ProductTypeText")
                        Else
                            drg.Item("ProductTypeText") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeAmount")) Then
                            drg.Item("BarcodeAmount") = dt.Rows(i).Item("BarcodeAmount")
                        Else
                            drg.Item("BarcodeAmount") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeUnit")) Then
                            drg.Item("BarcodeUnit") = dt.Rows(i).Item("BarcodeUnit")
                        Else
                            drg.Item("BarcodeUnit") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeReferenceNumber")) Then
                            drg.Item("BarcodeReferenceNumber") = dt.Rows(i).Item("BarcodeReferenceNumber")
                        Else
                            drg.Item("BarcodeReferenceNumber") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("DocumentNumber")) Then
                            drg.Item("DocumentNumber") = dt.Rows(i).Item("DocumentNumber")
                        Else
                            drg.Item("DocumentNumber") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("DocumentLOT")) Then
                            ' The source column is DocumentLOT, but it is stored under LotNumber
                            ' in the report table.
                            drg.Item("LotNumber") = dt.Rows(i).Item("DocumentLOT")
                        Else
                            drg.Item("LotNumber") = ""
                        End If
                        ' A left-half row is added here only when it holds the very last label of
                        ' the last source row, so an odd total still prints its lone label.
                        ' Otherwise the row waits and is added once its right half is filled.
                        If j = 1 Then
                            If j = Qty AndAlso rowNumber = dt.Rows.Count Then
                                dtReportDetails.Rows.Add(drg)
                            End If
                        Else
                            If j = Qty AndAlso rowNumber = dt.Rows.Count Then
                                dtReportDetails.Rows.Add(drg)
                            ElseIf IsSecond Then
                                dtReportDetails.Rows.Add(drg)
                            End If
                        End If
                        ' The next label goes into the right half of the row just filled.
                        nextRow = 2
                        IsSecond = True
                    Else
                        ' Fills the same fields into the _2 columns of the open row, with the same
                        ' null-to-empty rules as the left half.
                        If Not IsDBNull(dt.Rows(i).Item("ProductID")) Then
                            drg.Item("ProductID_2") = dt.Rows(i).Item("ProductID")
                        Else
                            drg.Item("ProductID_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("MaterialID")) Then
                            drg.Item("MaterialID_2") = dt.Rows(i).Item("MaterialID")
                        Else
                            drg.Item("MaterialID_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductSupplierID")) Then
                            drg.Item("ProductSupplierID_2") = dt.Rows(i).Item("ProductSupplierID")
                        Else
                            drg.Item("ProductSupplierID_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyID")) Then
                            drg.Item("CompanyID_2") = dt.Rows(i).Item("CompanyID")
                        Else
                            drg.Item("CompanyID_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductCode")) Then
                            drg.Item("ProductCode_2") = dt.Rows(i).Item("ProductCode")
                        Else
                            drg.Item("ProductCode_2") = ""
                        End If


                        If Not IsDBNull(dt.Rows(i).Item("ProductName1")) Then
                            drg.Item("ProductName1_2") = dt.Rows(i).Item("ProductName1")
                        Else
                            drg.Item("ProductName1_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("ProductName2")) Then
                            drg.Item("ProductName2_2") = dt.Rows(i).Item("ProductName2")
                        Else
                            drg.Item("ProductName2_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductBarcode")) Then
                            Dim barcodeData As String = ""
                            Dim cleanBarcode As String = ""
                            Dim barcodeAddOn As String = ""
                            barcodeData = dt.Rows(i).Item("ProductBarcode")
                            barcodeData = Microsoft.VisualBasic.Left(barcodeData, 12)
                            cleanBarcode = GenBarcode.EAN13(barcodeData)
                            drg.Item("ProductBarcode_2") = cleanBarcode
                        Else
                            drg.Item("ProductBarcode_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("ProductPrice")) Then
                            drg.Item("ProductPrice_2") = Format(dt.Rows(i).Item("ProductPrice"), "#,##0.00")
                        Else
                            drg.Item("ProductPrice_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeProductType")) Then
                            drg.Item("BarcodeProductType_2") = dt.Rows(i).Item("BarcodeProductType")
                        Else
                            drg.Item("BarcodeProductType_2") = DBNull.Value
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeProductTypeName")) Then
                            drg.Item("BarcodeProductTypeName_2") = dt.Rows(i).Item("BarcodeProductTypeName")
                        Else
                            drg.Item("BarcodeProductTypeName_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("SupplierName")) Then
                            drg.Item("SupplierName_2") = dt.Rows(i).Item("SupplierName")
                        Else
                            drg.Item("SupplierName_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("SupplierInfo")) Then
                            drg.Item("SupplierInfo_2") = dt.Rows(i).Item("SupplierInfo")
                        Else
                            drg.Item("SupplierInfo_2") = ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyName")) Then
                            drg.Item("CompanyName_2") = dt.Rows(i).Item("CompanyName")
                        Else
                            drg.Item("CompanyName_2") = ""
                        End If

                        Dim companyAddress As String = ""
                        If Not IsDBNull(dt.Rows(i).Item("CompanyAddress1")) Then
                            ' Unlike the left half, this version also removes every space from
                            ' CompanyAddress1, so the same company can print differently on the
                            ' two sides.
                            companyAddress += dt.Rows(i).Item("CompanyAddress1").ToString.Replace(" ", "")
                        Else
                            companyAddress += ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyAddress2")) Then
                            companyAddress += " " & dt.Rows(i).Item("CompanyAddress2").ToString.Replace(" ", "")
                        Else
                            companyAddress += ""
                        End If

                        If Not IsDBNull(dt.Rows(i).Item("CompanyCity")) Then
                            companyAddress += " " & dt.Rows(i).Item("CompanyCity").ToString.Replace(" ", "")
                        Else
                            companyAddress += ""
                        End If
                        companyAddress += " กทม."
                        If Not IsDBNull(dt.Rows(i).Item("CompanyZipcode")) Then
                            companyAddress &= " " & dt.Rows(i).Item("CompanyZipcode")
                        Else
                            companyAddress += ""
                        End If

                        drg.Item("CompanyAddress_2") = companyAddress
                        If Not IsDBNull(dt.Rows(i).Item("ProductTypeText")) Then
                            drg.Item("ProductTypeText_2") = dt.Rows(i).Item("ProductTypeText")
                        Else
                            drg.Item("ProductTypeText_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeAmount")) Then
                            drg.Item("BarcodeAmount_2") = dt.Rows(i).Item("BarcodeAmount")
                        Else
                            drg.Item("BarcodeAmount_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeUnit")) Then
                            drg.Item("BarcodeUnit_2") = dt.Rows(i).Item("BarcodeUnit")
                        Else
                            drg.Item("BarcodeUnit_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("BarcodeReferenceNumber")) Then
                            drg.Item("BarcodeReferenceNumber_2") = dt.Rows(i).Item("BarcodeReferenceNumber")
                        Else
                            drg.Item("BarcodeReferenceNumber_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("DocumentNumber")) Then
                            drg.Item("DocumentNumber_2") = dt.Rows(i).Item("DocumentNumber")
                        Else
                            drg.Item("DocumentNumber_2") = ""
                        End If
                        If Not IsDBNull(dt.Rows(i).Item("DocumentLOT")) Then
                            drg.Item("LotNumber_2") = dt.Rows(i).Item("DocumentLOT")
                        Else
                            drg.Item("LotNumber_2") = ""
                        End If

                        ' A filled right half completes the row, so it is always added here, and
                        ' the next label starts a new row on the left.
                        dtReportDetails.Rows.Add(drg)
                        nextRow = 1
                        IsSecond = False
                    End If
                Next
            Next
        End If
        ' The table is attached even when it has no rows, so the report binding always finds
        ' dtBarcodeDetail.
        dsReport.Tables.Add(dtReportDetails)
        Try
            ' The temporary table is dropped once its rows are read, so the same name cannot be
            ' printed twice. Any error from the DROP is swallowed so the labels already built are
            ' still returned.
            objDB.sqlExecute("DROP TABLE " + dummyTabaleBarcodeInfo + ";", objCnn)
        Catch ex As Exception
        End Try
        Return dsReport
    End Function

    ''' <summary>
    ''' Releases the connection and report document opened in Page_Load, after the response has been
    ''' produced or the error shown.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        cr.Close()
        cr.Dispose()
    End Sub

End Class
