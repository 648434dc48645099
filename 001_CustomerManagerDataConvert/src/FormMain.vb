Imports System.IO

Public Class FormMain

    Private Const TITLE As String = "コンバーター"

    ''' <summary>
    ''' 旧データベースを最新の状態に更新し、新データベースを作成または開きます
    ''' </summary>
    Private Sub ButtonConvert_Click(sender As Object, e As EventArgs) Handles ButtonConvert.Click
        Dim oldDataBase As String = TextBoxOldDataBase.Text
        Dim newDataBase As String = TextBoxNewDataBase.Text

        MDBAssist.SetConnectionString(oldDataBase, DataBase.User, Old.MySetting.DataBasePassword)
        ' The old database's connection string must be set before this call, and a non-Nothing
        ' message aborts the conversion before the new database is touched.
        Dim message As String = Old.ComUpdate.UpdateDataBase(oldDataBase)
        If message IsNot Nothing Then
            MsgBox(message, MsgBoxStyle.Exclamation, TITLE)
            Return
        End If

        Dim converted As Boolean
        If Not File.Exists(newDataBase) Then
            ' A missing file is created; default data is added only if that succeeds.
            converted = Controller.Initialize(newDataBase, True)
            If converted Then
                Controller.CreateDefaultData()
            End If
        Else
            ' AndAlso skips Initialize whenever CheckDataBase rejects the existing file.
            converted = Controller.CheckDataBase(newDataBase) AndAlso Controller.Initialize(newDataBase)
        End If

        If converted Then
            MsgBox("変換が完了しました。", MsgBoxStyle.Information, TITLE)
        End If
        ' Runs on success and failure alike, but not after the early return above.
        Controller.CloseDataBase()
    End Sub

End Class
