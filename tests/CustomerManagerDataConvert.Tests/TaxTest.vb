''' <summary>
''' Checks the tax rounding of Tax.GetTaxValue and Tax.GetTaxInValue on worked prices, and that
''' RoundModes.None gives 0.
''' </summary>
Public Class TaxTest

    <Theory>
    <InlineData(RoundModes.Truncate, 98)>
    <InlineData(RoundModes.Ceiling, 99)>
    <InlineData(RoundModes.Round, 99)>
    <InlineData(RoundModes.None, 0)>
    Public Sub GetTaxValueRoundsTheTaxOnAPreTaxPrice(mode As RoundModes, expected As Integer)
        ' 1234 at 8% is 98.72, so truncation gives 98 and the other rounding modes give 99.
        Assert.Equal(CDec(expected), Tax.GetTaxValue(1234D, 8D, mode))
    End Sub

    <Theory>
    <InlineData(RoundModes.Truncate, 74)>
    <InlineData(RoundModes.Ceiling, 75)>
    <InlineData(RoundModes.Round, 74)>
    <InlineData(RoundModes.None, 0)>
    Public Sub GetTaxInValueRoundsTheTaxContainedInAPrice(mode As RoundModes, expected As Integer)
        ' 1000 contains 1000×8/108 ≈ 74.07 of tax, which gives 74, 75 and 74.
        Assert.Equal(CDec(expected), Tax.GetTaxInValue(1000D, 8D, mode))
    End Sub

    <Fact>
    Public Sub GetTaxInValueGivesAWholeContainedTaxAsItIsInEveryMode()
        Assert.Equal({6D, 6D, 6D}, {RoundModes.Truncate, RoundModes.Ceiling, RoundModes.Round}.Select(Function(mode) Tax.GetTaxInValue(206D, 3D, mode)))
    End Sub

    <Fact>
    Public Sub GetTaxValueRoundsAHalfAwayFromZero()
        ' 25 at 10% is exactly 2.5, which rounds to 3, not the even 2.
        Assert.Equal(3D, Tax.GetTaxValue(25D, 10D, RoundModes.Round))
    End Sub

End Class
