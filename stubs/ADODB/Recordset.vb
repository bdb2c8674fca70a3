' Stands in for Microsoft ActiveX Data Objects (ADODB), a COM library that cannot run here.
' Members the eLeave code calls only. Recordset: a client cursor holding its whole result;
' rs("x") and rs.Fields("x") give the Field, whose Value is read at the current row.
Imports System.Data.SqlClient

Public Class Recordset
    Friend Const ClosedMessage As String = "Operation is not allowed when the object is closed."
    Friend Const NoCurrentMessage As String = "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record."
    Friend Const NotFoundMessage As String = "Item cannot be found in the collection corresponding to the requested name or ordinal."

    Friend Names As String() = {}
    Private ReadOnly data As New List(Of Object())
    Private pos As Integer
    Private isOpen As Boolean

    Public ReadOnly Property Fields As Fields

    Public Sub New()
        Fields = New Fields(Me)
    End Sub

    Friend Sub Load(r As SqlDataReader)
        ReDim Names(r.FieldCount - 1)
        For i As Integer = 0 To r.FieldCount - 1
            Names(i) = r.GetName(i)
        Next
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            r.GetValues(row)
            data.Add(row)
        End While
        pos = 0
        isOpen = True
    End Sub

    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            Return Fields(Index)
        End Get
    End Property

    Public ReadOnly Property State As Integer
        Get
            Return If(isOpen, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
        End Get
    End Property

    Private Sub CheckOpen()
        If Not isOpen Then Throw New InvalidOperationException(ClosedMessage)
    End Sub

    Private Sub CheckCurrent()
        If EOF OrElse BOF Then Throw New InvalidOperationException(NoCurrentMessage)
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            CheckOpen()
            Return pos >= data.Count
        End Get
    End Property

    Public ReadOnly Property BOF As Boolean
        Get
            CheckOpen()
            Return pos < 0 OrElse data.Count = 0
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            CheckOpen()
            Return data.Count
        End Get
    End Property

    Public Sub MoveFirst()
        CheckOpen()
        pos = 0
    End Sub

    Public Sub MoveLast()
        CheckOpen()
        If data.Count = 0 Then Throw New InvalidOperationException(NoCurrentMessage)
        pos = data.Count - 1
    End Sub

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException(NoCurrentMessage)
        pos += 1
    End Sub

    Public Sub MovePrevious()
        If BOF Then Throw New InvalidOperationException(NoCurrentMessage)
        pos -= 1
    End Sub

    ' ADO's GetRows: the rows from the current one on, as an array (field, row); the cursor ends after them.
    Public Function GetRows(Optional Rows As Integer = -1) As Object
        CheckCurrent()
        Dim n As Integer = data.Count - pos
        If Rows >= 0 AndAlso Rows < n Then n = Rows
        Dim result(Names.Length - 1, n - 1) As Object
        For r As Integer = 0 To n - 1
            For f As Integer = 0 To Names.Length - 1
                result(f, r) = data(pos + r)(f)
            Next
        Next
        pos += n
        Return result
    End Function

    Public Sub Close()
        CheckOpen()
        isOpen = False
    End Sub

    Friend Function ValueAt(index As Integer) As Object
        CheckCurrent()
        Return data(pos)(index)
    End Function
End Class

Public Class Fields
    Private ReadOnly rs As Recordset

    Friend Sub New(owner As Recordset)
        rs = owner
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return rs.Names.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As Field
        Get
            If TypeOf Index Is String Then
                For i As Integer = 0 To rs.Names.Length - 1
                    If String.Equals(rs.Names(i), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return New Field(rs, i)
                Next
            ElseIf CInt(Index) >= 0 AndAlso CInt(Index) < rs.Names.Length Then
                Return New Field(rs, CInt(Index))
            End If
            ' This throws IndexOutOfRangeException, as Parameters does, where ADO raises its error
            ' 3265 with this message.
            Throw New IndexOutOfRangeException(Recordset.NotFoundMessage)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly rs As Recordset
    Private ReadOnly index As Integer

    Friend Sub New(owner As Recordset, i As Integer)
        rs = owner
        index = i
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return rs.Names(index)
        End Get
    End Property

    ''' <summary>
    ''' Value can only be read in this stub. ADO's Field.Value can also be assigned to change the
    ''' current row.
    ''' </summary>
    Public ReadOnly Property Value As Object
        Get
            Return rs.ValueAt(index)
        End Get
    End Property
End Class
