''' <summary>
''' Checks the display helpers in Old.Format, the gender code conversions, the conversion extensions
''' and the database history list against expected outputs. Only the history test touches a file,
''' and it puts that file back afterwards.
''' </summary>
Public Class OldHelpersTest

    <Fact>
    Public Sub FormatTurnsDatesCountsAndCsvIntoTheirDisplayForms()
        Assert.Equal({"2009/01/01", "2009/01/02", ""}, {"20090101", "2009/1/2", "2009"}.Select(Function(s) Old.Format.ToShortDateString(s)))
        ' The twelve-digit and slashed forms are both accepted and seconds become :00, while an
        ' input too short to parse gives an empty string.
        Assert.Equal({"2009/01/01 23:35:00", "2009/01/01 23:35:00", ""}, {"200901012335", "2009/1/1 23:35:45", "2009"}.Select(Function(s) Old.Format.ToLongDateString(s)))
        Assert.Equal("""ab""""c""", Old.Format.CSVEscape("ab""c"))
        Using lbl As New Label, cb As New ComboBox
            Old.Format.SetLabelCount(lbl, 12345)
            Assert.Equal("表示件数    12,345 件", lbl.Text)
            ' Hours are clamped to 0–23 and zero-padded, so 30 gives 23 and -2 gives 00.
            For Each c In {("30", "23"), ("7", "07"), ("-2", "00")}
                cb.Text = c.Item1
                Old.Format.HourComboBoxLeave(cb, EventArgs.Empty)
                Assert.Equal(c.Item2, cb.Text)
            Next
            For Each c In {("75", "59"), ("x", "00")}
                cb.Text = c.Item1
                Old.Format.MinuteComboBoxLeave(cb, EventArgs.Empty)
                Assert.Equal(c.Item2, cb.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub GenderCodesAndNamesConvertBothWays()
        Assert.Equal({"男性", "女性", "その他（企業など）", ""}, {"1", "2", "3", "9"}.Select(Function(c) Gender.GetGenderStr(c)))
        ' その他 without its suffix still gives code 3, and unknown text gives 0.
        Assert.Equal({"1", "2", "3", "0"}, {"男性", "女性", "その他", "?"}.Select(Function(s) Gender.GetGenderCode(s)))
    End Sub

    <Fact>
    Public Sub ExtensionsConvertNumbersAndGiveTheMaximumOnFailure()
        ' A failed parse yields the type's maximum value rather than 0, and an enum yields its
        ' underlying number.
        Assert.Equal({12, Integer.MaxValue, 3}, {"12".ToInteger(), "x".ToInteger(), RoundModes.Ceiling.ToInteger()})
        Assert.Equal({9999999999L, Long.MaxValue, 3L}, {"9999999999".ToLong(), "".ToLong(), RoundModes.Ceiling.ToLong()})
        Assert.Equal({1.5, Double.MaxValue}, {"1.5".ToDouble(), "x".ToDouble()})
        Assert.Equal({1.25D, Decimal.MaxValue}, {"1.25".ToDecimal(), "x".ToDecimal()})
    End Sub

    <Fact>
    Public Sub HistoryKeepsFivePathsNewestFirst()
        Dim path As String = Old.MySetting.DataBaseHistoryFileName
        Dim saved As Byte() = If(File.Exists(path), File.ReadAllBytes(path), Nothing)
        Try
            For i As Integer = 1 To 6
                Old.MySetting.AddHistory("db" & i)
            Next
            ' Adding db3 again moves it to the front instead of duplicating it, and the cap of
            ' five drops db1, the oldest.
            Old.MySetting.AddHistory("db3")
            Assert.Equal({"db3", "db6", "db5", "db4", "db2"}, Old.MySetting.GetHistories())
        Finally
            If saved Is Nothing Then File.Delete(path) Else File.WriteAllBytes(path, saved)
        End Try
    End Sub

End Class
