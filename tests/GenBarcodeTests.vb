Imports ClsWebInventory
Imports Xunit

Public Class GenBarcodeTests
    <Fact>
    Public Sub EAN13AddsTheCheckDigitToTwelveDigitsAlone()
        ' The weighted sum is 4+0+3+1+3+9 plus 3×(0+6+8+3+3+3), which is 89, so the check digit is
        ' 10−9 = 1.
        Assert.Equal("4006381333931", GenBarcode.EAN13("400638133393"))
        Assert.Equal("8850000000010", GenBarcode.EAN13("885000000001"))
        ' Eleven digits fail the twelve-digit pattern, so the result is empty.
        Assert.Equal("", GenBarcode.EAN13("40063813339"))
    End Sub
End Class
