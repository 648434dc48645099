' Shared, stateless helpers for the forms. One writes a padded record count into a label, and two
' turn date strings into fixed slash-separated text. One quotes a CSV field, and two Leave
' handlers force hour and minute combo boxes to in-range two-digit values. The handlers do nothing
' unless the sender is a ComboBox.
Option Strict On
Namespace Old
Public Class Format

    ''' <summary>
    ''' 表示件数の書式
    ''' </summary>
    ''' <remarks>{0}に件数がはいる</remarks>
    Public Const CountFormat As String = "表示件数 {0} 件"

    ''' <summary>
    ''' 表示件数のフィールドの長さ
    ''' </summary>
    ''' <remarks></remarks>
    Public Const CountLength As Integer = 9

    ''' <summary>
    ''' 件数ラベルに件数を表示する
    ''' </summary>
    ''' <param name="lbl"></param>
    ''' <param name="count"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetLabelCount(ByVal lbl As System.Windows.Forms.Label, ByVal count As Integer)
        ' N0 adds group separators, then PadLeft right-aligns to 9 characters, so 1234 becomes "
        ' 1,234" with four leading spaces; longer counts are not cut.
        lbl.Text = String.Format(CountFormat, count.ToString("N0").PadLeft(CountLength))
    End Sub

    ''' <summary>
    ''' 文字列の日付データをyyyy/MM/ddの形式にする。
    ''' 例：20090101 -> 2009/01/01
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 入力値詳細：
    '''    yyyyMMdd
    '''    yyyy-M-d
    '''    yyyy/M/d
    ''' 出力値詳細：
    '''    yyyy/MM/dd
    ''' </remarks>
    Public Shared Function ToShortDateString(ByVal str As String) As String
        ' Text that IsDate accepts is reformatted. Otherwise the first eight characters are sliced
        ' as year, month and day without any check, so a digit string like 20090101 gives
        ' 2009/01/01 and characters after the eighth are ignored.
        If IsDate(str) Then
            Return CDate(str).ToString("yyyy/MM/dd")
        Else
            Dim year As String
            Dim month As String
            Dim day As String
            ' Shorter non-date text returns an empty string instead of reaching Substring.
            If str.Length < 8 Then
                Return ""
            End If
            year = str.Substring(0, 4)
            month = str.Substring(4, 2)
            day = str.Substring(6, 2)
            Return String.Format("{0}/{1}/{2}", year, month, day)
        End If
    End Function

    ''' <summary>
    ''' 文字列の日付データをyyyy/MM/dd HH:mm:ssの形式にする。
    ''' 例：200901012335 -> 2009/01/01 23:35:00
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 入力値詳細：
    '''    yyyyMMddHHmm
    '''    yyyy/M/d H:M
    '''    yyyy-M-d H:M
    ''' 出力値詳細：
    '''    yyyy/MM/dd HH:mm:00
    ''' </remarks>
    Public Shared Function ToLongDateString(ByVal str As String) As String
        If IsDate(str) Then
            Dim d As Date = CDate(str)
            ' Seconds are always written as 00, even when the parsed date carries seconds.
            Return d.ToString("yyyy/MM/dd HH:mm:00")
        Else
            Dim year As String
            Dim month As String
            Dim day As String
            Dim hour As String
            Dim min As String
            ' The slicing branch needs 12 characters: 200901012335 becomes 2009/01/01 23:35:00.
            If str.Length < 12 Then
                Return ""
            End If
            year = str.Substring(0, 4)
            month = str.Substring(4, 2)
            day = str.Substring(6, 2)
            hour = str.Substring(8, 2)
            min = str.Substring(10, 2)
            Return String.Format("{0}/{1}/{2} {3}:{4}:00", year, month, day, hour, min)
        End If
    End Function

    ''' <summary>
    ''' CSVへのエスケープを行う。
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns>エスケープされた文字列を返す。</returns>
    ''' <remarks></remarks>
    Public Shared Function CSVEscape(ByVal str As String) As String
        Dim escapeString As String = """"
        ' Inner quotes are doubled before wrapping, so a"b becomes "a""b" and commas or line
        ' breaks stay within one field.
        str = str.Replace(escapeString, escapeString & escapeString)
        str = escapeString & str & escapeString
        Return str
    End Function

    ''' <summary>
    ''' 時間テキストボックス（23時間制）からフォーカスが移った
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub HourComboBoxLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is System.Windows.Forms.ComboBox Then
            With CType(sender, System.Windows.Forms.ComboBox)
                Dim hh As String = .Text
                Dim hh_i As Integer = 0
                ' Non-numeric text leaves 0. Numeric text goes through CInt, which rounds, so 7.6
                ' becomes 8 before clamping to 0..23; 30 becomes 23 and 7 is shown as 07.
                If IsNumeric(hh) = True Then
                    hh_i = CInt(hh)
                End If
                hh_i = If(hh_i < 0, 0, If(23 < hh_i, 23, hh_i))
                .Text = hh_i.ToString("00")
            End With
        End If
    End Sub

    ''' <summary>
    ''' 分テキストボックスからフォーカスが移った
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub MinuteComboBoxLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is System.Windows.Forms.ComboBox Then
            With CType(sender, System.Windows.Forms.ComboBox)
                Dim mm As String = .Text
                Dim mm_i As Integer = 0
                ' Same rule as the hour handler with an upper bound of 59: empty text gives 00,
                ' and 75 gives 59.
                If IsNumeric(mm) = True Then
                    mm_i = CInt(mm)
                End If
                mm_i = If(mm_i < 0, 0, If(59 < mm_i, 59, mm_i))
                .Text = mm_i.ToString("00")
            End With
        End If
    End Sub

End Class
End Namespace
