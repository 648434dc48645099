Imports System.Data.Common
Imports Fensavex.Db

Partial Public Class Sequence

    ''' <summary>
    ''' Hands out the next Id of T (one more than the largest Key recorded under T's class name,
    ''' 1 when none) and records it at once as a Sequence row, through the context's connection
    ''' and transaction, so that several calls before one SubmitChanges give different ids.
    ''' </summary>
    Public Shared Function GetNewId(Of T As {Class, New})(context As Context) As Long
        Using command As DbCommand = context.DataContext.Connection.CreateCommand()
            command.Transaction = context.DataContext.Transaction
            AddParameter(command, "@Name", GetType(T).Name)
            command.CommandText = "select ifnull(max(Key), 0) + 1 from Sequence where Name = @Name;"
            Dim id As Long = Convert.ToInt64(command.ExecuteScalar())

            AddParameter(command, "@Key", id)
            command.CommandText = "insert into Sequence (Name, Key, Status, Enable) values (@Name, @Key, 0, 1);"
            command.ExecuteNonQuery()
            Return id
        End Using
    End Function 'GetNewId

    Private Shared Sub AddParameter(command As DbCommand, name As String, value As Object)
        Dim parameter As DbParameter = command.CreateParameter()
        parameter.ParameterName = name
        parameter.Value = value
        command.Parameters.Add(parameter)
    End Sub 'AddParameter

End Class
