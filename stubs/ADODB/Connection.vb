' Stands in for Microsoft ActiveX Data Objects (ADODB), a COM library that cannot run here.
' Members the eLeave code calls only. Connection: ADO's "Provider=SQLOLEDB.1;..." string is
' handed to System.Data.SqlClient without its Provider part; BeginTrans starts a SqlTransaction
' that every command on the connection joins until CommitTrans or RollbackTrans.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class Connection
    Public Property ConnectionString As String = ""
    Public Property CommandTimeout As Integer = 30
    Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

    Private sql As SqlConnection
    Private tx As SqlTransaction

    Public ReadOnly Property State As Integer
        Get
            Return If(sql IsNot Nothing AndAlso sql.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
        End Get
    End Property

    Public Sub Open()
        Dim b As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
        b.Remove("Provider")
        sql = New SqlConnection(b.ConnectionString)
        sql.Open()
    End Sub

    Public Sub Close()
        If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException(Recordset.ClosedMessage)
        sql.Close()
        tx = Nothing
    End Sub

    Public Function Execute(CommandText As String) As Recordset
        Return Run(New SqlCommand(CommandText), CommandTimeout)
    End Function

    Public Function BeginTrans() As Integer
        If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException(Recordset.ClosedMessage)
        tx = sql.BeginTransaction()
        Return 1
    End Function

    Public Sub CommitTrans()
        If tx Is Nothing Then Throw New InvalidOperationException("No transaction is active.")
        tx.Commit()
        tx = Nothing
    End Sub

    Public Sub RollbackTrans()
        If tx Is Nothing Then Throw New InvalidOperationException("No transaction is active.")
        tx.Rollback()
        tx = Nothing
    End Sub

    ' Runs a command on this connection (inside the open transaction, if any) and reads the
    ' first result set whole, as a client cursor does. No result set gives a closed recordset.
    Friend Function Run(cmd As SqlCommand, timeout As Integer) As Recordset
        If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException(Recordset.ClosedMessage)
        cmd.Connection = sql
        cmd.Transaction = tx
        cmd.CommandTimeout = timeout
        Dim rs As New Recordset()
        Using r As SqlDataReader = cmd.ExecuteReader()
            Dim hasColumns As Boolean = r.FieldCount > 0
            Do While Not hasColumns AndAlso r.NextResult()
                hasColumns = r.FieldCount > 0
            Loop
            If hasColumns Then rs.Load(r)
        End Using
        Return rs
    End Function
End Class
