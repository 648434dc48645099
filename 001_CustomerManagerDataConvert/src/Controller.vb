Imports Fensavex.Db
Imports Ds = CustomerManagerDataConvert.Ds


''' <summary>
''' Both fields are Friend so code in this assembly can set them, while the public properties
''' only read them.
''' </summary>
Class Controller

#Region "Static"

    ''' <summary>
    ''' The time provider used to set the time of commit.
    ''' </summary>
    Public Shared TimeProvider As ITimeProvider


    Friend Shared _Context As Context
    ''' <summary>
    ''' Context used to managing connectiom with db.
    ''' </summary>
    Public Shared ReadOnly Property Context As Context
        Get
            ' This stays Nothing until assigned, and BaseTable.GetTable() and Refresh rely on
            ' it being set first.
            Return _Context
        End Get
    End Property ' Context

    Friend Shared _Connector As TConnector
    ''' <summary>
    ''' Connector used to creating connection with db.
    ''' </summary>
    Public Shared ReadOnly Property Connector As TConnector
        Get
            Return _Connector
        End Get
    End Property 'Connector

#End Region ' Static

End Class 'Controller
