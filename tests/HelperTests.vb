Imports Fennoren.Web.Help

Public Class HelperTests
    <Fact>
    Public Sub AmountInWordsUsesIndianGroupingAndPaise()
        Assert.Equal("Rupees One Thousand Only", Helper.AmountInWords("1000.00"))
        Assert.Equal("Rupees One Thousand Two Hundred Fifty and Paise Fifty Only", Helper.AmountInWords("1250.50"))
        Assert.Equal("Rupees Twelve Crore Thirty Four Lakh Fifty Six Thousand Seven Hundred Eighty Nine and Paise Five Only", Helper.AmountInWords("123456789.05"))
        Assert.Equal("Rupees Zero and Paise Ninety Nine Only", Helper.AmountInWords("0.99"))
    End Sub

    <Fact>
    Public Sub PrecisionGivesFormatPatternOrNothingWhenNegative()
        Assert.Equal("0", Helper.GetPrecision4FormatFnc(0))
        Assert.Equal("0.000", Helper.GetPrecision4FormatFnc(3))
        Assert.Null(Helper.GetPrecision4FormatFnc(-1))
    End Sub
End Class
