' Stand-in for SAP's Crystal Reports runtime (CrystalDecisions.Shared): only what the barcode page uses.
Namespace CrystalDecisions.Shared
    Public Enum ExportDestinationType
        DiskFile = 1
    End Enum

    Public Enum ExportFormatType
        PortableDocFormat = 5
    End Enum

    Public Enum PaperSize
        DefaultPaperSize = 0
    End Enum

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property DestinationOptions As Object
        Public Property FormatOptions As Object
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class
End Namespace

Namespace CrystalDecisions.Web
    ''' <summary>
    ''' In this stub the viewer has no ReportSource or other members, unlike Crystal's viewer
    ''' control.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
