' Stand-in for SAP's Crystal Reports runtime (CrystalDecisions.CrystalReports.Engine): a report file
' here is plain text, one column name a line; Export writes a one-page PDF with a text line a row
' of the data source's table, made of the values of those columns.
Imports System.IO
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class PrintOptions
        Public Property PaperSize As PaperSize
    End Class

    Public Class ReportDocument
        Implements IDisposable
        Private columns As String()
        Private source As DataTable

        Public ReadOnly Property PrintOptions As New PrintOptions
        Public ReadOnly Property ExportOptions As New ExportOptions

        Public Sub Load(ByVal filename As String)
            columns = File.ReadAllLines(filename).Select(Function(l) l.Trim).Where(Function(l) l <> "").ToArray
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            source = dataSet.Tables(0)
        End Sub

        ''' <summary>
        ''' This stub ignores the export format type and the print paper size and always writes a
        ''' PDF, while Crystal exports to the format the options name.
        ''' </summary>
        Public Sub Export(ByVal options As ExportOptions)
            Dim lines As New List(Of String)
            For Each row As DataRow In source.Rows
                lines.Add(String.Join("  ", columns.Select(Function(c) row(c).ToString).Where(Function(v) v <> "")))
            Next
            Const size As Integer = 8
            Dim width As Integer = 40 + size * If(lines.Count = 0, 0, lines.Max(Function(l) l.Length))
            Dim height As Integer = 40 + 2 * size * lines.Count
            Dim content As New StringBuilder("BT /F1 " & size & " Tf 20 " & (height - 20 - size) & " Td " & (2 * size) & " TL")
            For Each line As String In lines
                content.Append(" (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            content.Append(" ET")
            Dim objects As String() = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & width & " " & height & "] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content.ToString & vbLf & "endstream"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i As Integer = 0 To objects.Length - 1
                offsets.Add(pdf.Length)
                pdf.Append((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each offset As Integer In offsets
                pdf.Append(offset.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer << /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            ' In this stub, each character above code 255 is written as "?", whereas Crystal
            ' exports Unicode text.
            Dim bytes As Byte() = pdf.ToString.Select(Function(ch) CByte(If(AscW(ch) < 256, AscW(ch), AscW("?"c)))).ToArray
            File.WriteAllBytes(CType(options.DestinationOptions, DiskFileDestinationOptions).DiskFileName, bytes)
        End Sub

        Public Sub Close()
            columns = Nothing
            source = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class
End Namespace
