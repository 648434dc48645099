' Defines an ApplicationException for database access errors, carrying only a message.
Imports System.Data.OleDb

''' <summary>
''' MDBのアクセス例外
''' </summary>
''' <remarks></remarks>
Public Class MDBAssistException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
