' Stands in for Microsoft ActiveX Data Objects (ADODB), a COM library that cannot run here.
' Members the eLeave code calls only. Command: adCmdText binds its parameters in order to the
' "?" marks outside string literals (sent as @p1, @p2, ...); adCmdStoredProc calls the procedure
' with the parameters by their names and fills output parameters' Value after Execute.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""
    Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdUnknown
    Public ReadOnly Property Parameters As New Parameters()

    Public Sub let_ActiveConnection(value As Object)
        ActiveConnection = CType(value, Connection)
    End Sub

    Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adVarWChar,
                                    Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput,
                                    Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
        Return New Parameter() With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
    End Function

    Public Function Execute() As Recordset
        If ActiveConnection Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation.")
        Dim cmd As New SqlCommand()
        Dim bound As New List(Of KeyValuePair(Of Parameter, SqlParameter))
        If CommandType = CommandTypeEnum.adCmdStoredProc Then
            cmd.CommandType = System.Data.CommandType.StoredProcedure
            cmd.CommandText = CommandText
            For Each p As Parameter In Parameters.List
                bound.Add(New KeyValuePair(Of Parameter, SqlParameter)(p, p.ToSql(If(p.Name.StartsWith("@"), p.Name, "@" & p.Name))))
            Next
        Else
            Dim text As New StringBuilder()
            Dim inLiteral As Boolean = False
            Dim marks As Integer = 0
            For Each ch As Char In CommandText
                If ch = "'"c Then inLiteral = Not inLiteral
                If ch = "?"c AndAlso Not inLiteral AndAlso marks < Parameters.Count Then
                    marks += 1
                    text.Append("@p" & marks)
                Else
                    text.Append(ch)
                End If
            Next
            cmd.CommandText = text.ToString()
            For i As Integer = 0 To marks - 1
                bound.Add(New KeyValuePair(Of Parameter, SqlParameter)(Parameters.List(i), Parameters.List(i).ToSql("@p" & (i + 1))))
            Next
        End If
        For Each b In bound
            cmd.Parameters.Add(b.Value)
        Next
        ' The timeout is always 30 seconds, which is ADO's default for a Command. ADO's Command
        ' has a CommandTimeout property to change it, and this stub has none.
        Dim rs As Recordset = ActiveConnection.Run(cmd, 30)
        For Each b In bound
            If b.Value.Direction <> ParameterDirection.Input Then b.Key.Value = b.Value.Value
        Next
        Return rs
    End Function
End Class

Public Class Parameters
    Friend ReadOnly List As New List(Of Parameter)

    Public Sub Append(Obj As Object)
        List.Add(CType(Obj, Parameter))
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Parameter
        Get
            If TypeOf Index Is String Then
                For Each p As Parameter In List
                    If String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return p
                Next
            ElseIf CInt(Index) >= 0 AndAlso CInt(Index) < List.Count Then
                Return List(CInt(Index))
            End If
            ' A name or ordinal that is not in the list throws IndexOutOfRangeException in this
            ' stub. ADO raises its own error 3265 with this message instead.
            Throw New IndexOutOfRangeException(Recordset.NotFoundMessage)
        End Get
    End Property
End Class

Public Class Parameter
    Public Property Name As String = ""
    Public Property Type As DataTypeEnum
    Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
    Public Property Size As Integer
    Public Property Value As Object

    ' The SqlClient parameter for this one. Input values are converted to the declared type as
    ' ADO does (Nothing and DBNull become NULL); output sizes are kept, input sizes left to SqlClient.
    Friend Function ToSql(sqlName As String) As SqlParameter
        Dim p As New SqlParameter(sqlName, SqlType())
        Select Case Direction
            Case ParameterDirectionEnum.adParamOutput : p.Direction = ParameterDirection.Output
            Case ParameterDirectionEnum.adParamInputOutput : p.Direction = ParameterDirection.InputOutput
            Case Else : p.Direction = ParameterDirection.Input
        End Select
        If p.Direction <> ParameterDirection.Input AndAlso Size > 0 Then p.Size = Size
        p.Value = If(p.Direction = ParameterDirection.Output, DBNull.Value, Coerced())
        Return p
    End Function

    Private Function SqlType() As SqlDbType
        Select Case Type
            Case DataTypeEnum.adInteger : Return SqlDbType.Int
            Case DataTypeEnum.adDouble : Return SqlDbType.Float
            Case DataTypeEnum.adDate : Return SqlDbType.DateTime
            Case DataTypeEnum.adBoolean : Return SqlDbType.Bit
            Case DataTypeEnum.adChar : Return SqlDbType.Char
            Case DataTypeEnum.adVarChar : Return SqlDbType.VarChar
            Case Else : Return SqlDbType.NVarChar
        End Select
    End Function

    Private Function Coerced() As Object
        If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return DBNull.Value
        Select Case Type
            Case DataTypeEnum.adInteger : Return CInt(Value)
            Case DataTypeEnum.adDouble : Return CDbl(Value)
            Case DataTypeEnum.adDate : Return CDate(Value)
            Case DataTypeEnum.adBoolean : Return CBool(Value)
            Case Else : Return CStr(Value)
        End Select
    End Function
End Class
