Imports System.Data.Linq

Imports Fensavex.Db


''' <summary>
''' Each closed type BaseTable(Of X) has its own shared _Table field, so entity types never
''' overwrite each other's table.
''' </summary>
Public Class BaseTable(Of T As {Class, IBaseTable, New})

    Private Shared _Table As Table(Of T)

    ''' <summary>
    ''' Return table of T class.
    ''' </summary>
    Public Shared Function GetTable() As Table(Of T)
        Return GetTable(Controller.Context)
    End Function 'GetTable

    ''' <summary>
    ''' Return table of T class.
    ''' </summary>
    ''' <param name="connector">Connector.</param>
    ''' <returns></returns>
    Public Shared Function GetTable(connector As Connector) As Table(Of T)
        Return GetTable(connector, False)
    End Function 'GetTable

    ''' <summary>
    ''' Return table of T class.
    ''' </summary>
    ''' <param name="connector">Connector.</param>
    ''' <param name="setNewTransaction">If true, when this connection close - transaction will be commited</param>
    ''' <returns></returns>
    Public Shared Function GetTable(connector As Connector, setNewTransaction As Boolean) As Table(Of T)
        Dim ctx As Context
        ' Every call builds a separate context, so the returned table is bound to it rather
        ' than to Controller.Context.
        ctx = connector.CreateContext(setNewTransaction)

        Return GetTable(ctx)
    End Function 'GetTable

    ''' <summary>
    ''' Return table of T class.
    ''' </summary>
    ''' <param name="context">Context.</param>
    ''' <returns></returns>
    Public Shared Function GetTable(context As Context) As Table(Of T)
        ' The last context passed in wins, because _Table is shared by all callers for the
        ' same T.
        _Table = context.GetTable(Of T)()
        Return _Table
    End Function 'GetTable

    ''' <summary>
    ''' Return table of T class.
    ''' </summary>
    Public Shared Property Table() As Table(Of T)
        Get
            ' Each read goes to the current Controller.Context, so it follows any later
            ' replacement of that context.
            Return GetTable()
        End Get
        Private Set(ByVal value As Table(Of T))
            _Table = value
        End Set
    End Property 'Table

    ''' <summary>
    ''' Refresh data in context.
    ''' </summary>
    Public Shared Sub Refresh()
        Refresh(RefreshMode.OverwriteCurrentValues)
    End Sub 'Refresh

    ''' <summary>
    ''' Refreshes the objects in the set of provided entities.
    ''' </summary>
    ''' <param name="mode">The mode for the refresh operation.</param>
    Public Shared Sub Refresh(mode As RefreshMode)
        ' This always acts on Controller.Context, never on a context created through a
        ' connector overload.
        Controller.Context.Refresh(Of T)(mode)
    End Sub 'Refresh

    ''' <summary>
    ''' Return next Id in table.
    ''' </summary>
    Public Shared Function GetNewId(context As Context) As Long
        Return Sequence.GetNewId(Of T)(context)
    End Function 'GetNewId

    ''' <summary>
    ''' Return next Id in table.
    ''' </summary>
    Public Shared Function GetNewId() As Long
        Return Sequence.GetNewId(Of T)()
    End Function 'GetNewId

    ''' <summary>
    ''' Return class name.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetClassName() As String
        Return ""
    End Function

End Class 'BaseTable
