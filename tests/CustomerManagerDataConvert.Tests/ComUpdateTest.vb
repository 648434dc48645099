<Collection("OldDataBase")>
Public Class ComUpdateTest

    <Fact>
    Public Sub UpdateDataBaseRefusesAFileWithoutAVersionAndLeavesItAsItWas()
        Dim path As String = OldDataBaseFile.Create("CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25))",
                                                    "INSERT INTO M_INFO (DATABASE_VERSION) VALUES (NULL)",
                                                    "CREATE TABLE M_SYSTEM (SYSTEM_ID INT)",
                                                    "INSERT INTO M_SYSTEM VALUES (5)")
        Dim before As Byte() = File.ReadAllBytes(path)
        Assert.StartsWith("データベースのバージョン情報が読み取れません。", Old.ComUpdate.UpdateDataBase(path))
        Assert.Equal(before, File.ReadAllBytes(path))
    End Sub

    <Fact>
    Public Sub CheckDataBaseNormalizationGivesTheAccessMessageWhenTheFileTakesNoWrite()
        Dim path As String = OldDataBaseFile.Create("CREATE TABLE M_INFO (INFO_ID AUTOINCREMENT PRIMARY KEY, DATABASE_VERSION TEXT(25))",
                                                    "INSERT INTO M_INFO (DATABASE_VERSION) VALUES ('2.7.0.5')")
        Dim msg As String = Nothing
        Assert.False(Old.ComUpdate.CheckDataBaseNormalization(path, msg))
        Assert.StartsWith("データベースファイルへのアクセスに失敗しました。", msg)
    End Sub

End Class
