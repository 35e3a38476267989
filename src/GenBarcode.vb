Imports System.Text.RegularExpressions

Namespace ClsWebInventory
    Public Class GenBarcode
        ' The 13-digit EAN-13 code of 12 digits: the digits and their check digit; "" for anything else.
        Public Shared Function EAN13(ByVal data As String) As String
            If Not Regex.IsMatch(If(data, ""), "^[0-9]{12}$") Then
                Return ""
            End If
            Dim sum As Integer = 0
            For i As Integer = 0 To 11
                sum += CInt(data.Substring(i, 1)) * If(i Mod 2 = 0, 1, 3)
            Next
            Return data & ((10 - sum Mod 10) Mod 10).ToString
        End Function

        ' A 2- or 5-digit EAN add-on as given; "" for anything else.
        Public Shared Function barcodeAddOn(ByVal data As String) As String
            If Regex.IsMatch(If(data, ""), "^([0-9]{2}|[0-9]{5})$") Then
                Return data
            End If
            Return ""
        End Function
    End Class
End Namespace
