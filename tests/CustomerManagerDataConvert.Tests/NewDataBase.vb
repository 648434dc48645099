''' <summary>
''' A temporary database file for one test class, made by Controller.Initialize(path, True)
''' (and filled by Controller.CreateDefaultData in DefaultDataBase). Controller's state is
''' static, so every class that uses it is in the "Controller" collection.
''' </summary>
Public Class NewDataBase
    Implements IDisposable

    Public ReadOnly Property FilePath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
    Public ReadOnly Property Created As Boolean

    Public Sub New()
        Created = Controller.Initialize(FilePath, True)
    End Sub

    ''' <summary>Runs SQL on the open database and gives back the first value as a number.</summary>
    Public Shared Function Count(sql As String) As Long
        Using command As Commander = Controller.Connector.CreateCommander()
            Return Convert.ToInt64(command.ExecuteScalar(sql))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Controller.CloseDataBase()
        File.Delete(FilePath)
        File.Delete(FilePath & "-journal")
    End Sub

End Class

Public Class DefaultDataBase
    Inherits NewDataBase

    Public Sub New()
        Controller.CreateDefaultData()
    End Sub

End Class
