' SQL Server stand-in: what the engine hands back to the TDS layer for one request.
' The engine (Engine*.vb) fills these; the TDS layer (Tds*.vb) writes them as tokens.

Public Enum ColumnType
    Int         ' INTN 4
    BigInt      ' INTN 8
    Bit         ' BITN
    Money       ' MONEYN 8 (read by the client as Decimal)
    Float       ' FLTN 8
    DateTime    ' DATETIMN 8
    VarChar     ' BIGVARCHAR / NVARCHAR text
End Enum

Public Class ResultColumn
    Public Name As String
    Public Type As ColumnType
End Class

Public MustInherit Class BatchItem
End Class

' A result set: COLMETADATA, ROW tokens, then DONE with the row count.
Public Class ResultSet
    Inherits BatchItem
    Public Columns As New List(Of ResultColumn)
    Public Rows As New List(Of Object())   ' DBNull.Value stands for NULL
End Class

' A statement that returns no rows: DONE with the count.
Public Class RowCount
    Inherits BatchItem
    Public Count As Integer
End Class

' An ERROR token (the client raises SqlException); the batch may go on after it.
Public Class ErrorItem
    Inherits BatchItem
    Public Number As Integer = 50000
    Public Severity As Integer = 16
    Public State As Integer = 1
    Public Message As String
    Public Procedure As String = ""
    Public LineNumber As Integer = 1
End Class

' RETURNVALUE token for an OUTPUT parameter of an RPC call.
Public Class ReturnValue
    Inherits BatchItem
    Public Name As String
    Public Type As ColumnType
    Public Value As Object
End Class

' A typed parameter of an RPC call (sp_executesql), already decoded by the TDS layer.
Public Class RpcParameter
    Public Name As String          ' with the leading @
    Public Value As Object         ' DBNull.Value for NULL
    Public IsOutput As Boolean
End Class
