''' <summary>MDBAssist's connection string is shared: the tests that set it run one at a time.</summary>
<CollectionDefinition("OldDataBase")>
Public Class OldDataBaseCollection
End Class

Public Module OldDataBaseFile

    Private lastPath As String = Nothing

    ''' <summary>
    ''' A new old-database file in the temporary folder, made through MDBAssist with the given Jet
    ''' statements; MDBAssist's connection string is left pointing at it, as the converter sets it.
    ''' The file of the previous call is deleted (the tests of the collection run one at a time).
    ''' </summary>
    Public Function Create(ParamArray statements As String()) As String
        If lastPath IsNot Nothing Then File.Delete(lastPath)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        lastPath = path
        File.WriteAllBytes(path, {})
        MDBAssist.SetConnectionString(path, DataBase.User, Old.MySetting.DataBasePassword)
        Using ma As New MDBAssist(MDBAssist.OpenMode.ShareExclusive)
            For Each sql As String In statements
                ma.ExecuteNonQuery(sql)
            Next
        End Using
        Return path
    End Function

End Module
