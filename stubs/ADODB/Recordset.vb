' Stand-in for the COM ADO Recordset, Fields and Field (ADODB): there is no COM here, so it runs the SQL through
' System.Data.SqlClient and holds all rows on the client in a DataTable, as an ADO client cursor does.
Imports System.Data.SqlClient

Namespace ADODB

    Public Class Field
        Private ReadOnly _owner As Recordset
        Private ReadOnly _ordinal As Integer

        Friend Sub New(owner As Recordset, ordinal As Integer)
            _owner = owner
            _ordinal = ordinal
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _owner.Table.Columns(_ordinal).ColumnName
            End Get
        End Property

        ''' <summary>The current record's value; DBNull.Value for NULL, as in ADO.</summary>
        Public ReadOnly Property Value As Object
            Get
                Return _owner.CurrentRow()(_ordinal)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly _owner As Recordset

        Friend Sub New(owner As Recordset)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _owner.Table.Columns.Count
            End Get
        End Property

        ''' <summary>A field by name (case-insensitive) or by ordinal.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim table = _owner.Table
                Dim ordinal As Integer = -1
                If TypeOf Index Is String Then
                    Dim col = table.Columns(CStr(Index))
                    If col IsNot Nothing Then ordinal = col.Ordinal
                Else
                    ordinal = CInt(Index)
                End If
                If ordinal < 0 OrElse ordinal >= table.Columns.Count Then Throw ItemNotFound()
                Return New Field(_owner, ordinal)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Field)
            For i = 0 To Count - 1
                list.Add(New Field(_owner, i))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class Recordset
        Private _table As DataTable
        Private _position As Integer
        Private _cursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Private _cursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly

        Public ReadOnly Property State As Integer
            Get
                Return If(_table Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Property CursorLocation As CursorLocationEnum
            Get
                Return _cursorLocation
            End Get
            Set(value As CursorLocationEnum)
                If _table IsNot Nothing Then Throw ObjectOpen()
                _cursorLocation = value
            End Set
        End Property

        Public ReadOnly Property CursorType As CursorTypeEnum
            Get
                Return _cursorType
            End Get
        End Property

        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            If _table IsNot Nothing Then Throw ObjectOpen()

            Dim cmd As SqlCommand
            Dim ownConnection As Connection = Nothing
            If TypeOf Source Is Command Then
                Dim command = DirectCast(Source, Command)
                Dim conn = TryCast(If(IsMissing(ActiveConnection), command.ActiveConnection, ActiveConnection), Connection)
                If conn Is Nothing OrElse conn.State <> ObjectStateEnum.adStateOpen Then Throw BadConnection()
                cmd = command.ToSqlCommand(conn)
            ElseIf TypeOf Source Is String Then
                Dim conn As Connection
                If TypeOf ActiveConnection Is Connection Then
                    conn = DirectCast(ActiveConnection, Connection)
                ElseIf TypeOf ActiveConnection Is String Then
                    ownConnection = New Connection()
                    ownConnection.Open(CStr(ActiveConnection))
                    conn = ownConnection
                Else
                    Throw BadConnection()
                End If
                If conn.State <> ObjectStateEnum.adStateOpen Then Throw BadConnection()
                cmd = New SqlCommand(CStr(Source), conn.SqlConnection) With {.CommandTimeout = conn.CommandTimeout}
            Else
                Throw New ArgumentException("Source must be SQL text or a Command.", NameOf(Source))
            End If

            Try
                Using cmd
                    _table = Fetch(cmd)
                End Using
            Finally
                If ownConnection IsNot Nothing Then ownConnection.Close()
            End Try
            ' a client cursor is always static
            _cursorType = If(_cursorLocation = CursorLocationEnum.adUseClient, CursorTypeEnum.adOpenStatic,
                             If(CursorType = CursorTypeEnum.adOpenUnspecified, CursorTypeEnum.adOpenForwardOnly, CursorType))
            _position = 0
        End Sub

        ''' <summary>Runs the batch and keeps the rows of the first result set that has columns (later ones are read through so their errors surface).</summary>
        Private Shared Function Fetch(cmd As SqlCommand) As DataTable
            Dim table As DataTable = Nothing
            Using reader = cmd.ExecuteReader()
                Do
                    If table Is Nothing AndAlso reader.FieldCount > 0 Then
                        table = New DataTable()
                        For i = 0 To reader.FieldCount - 1
                            Dim name As String = reader.GetName(i)
                            If String.IsNullOrEmpty(name) Then name = "Expr" & (1000 + i)
                            Dim unique As String = name
                            Dim k As Integer = 1
                            While table.Columns.Contains(unique)
                                unique = name & k
                                k += 1
                            End While
                            table.Columns.Add(unique, reader.GetFieldType(i))
                        Next
                        Dim values(reader.FieldCount - 1) As Object
                        While reader.Read()
                            reader.GetValues(values)
                            table.Rows.Add(values)
                        End While
                    Else
                        While reader.Read()
                        End While
                    End If
                Loop While reader.NextResult()
            End Using
            If table Is Nothing Then table = New DataTable() ' a batch without rows opens an empty recordset
            Return table
        End Function

        Public Sub Close()
            If _table Is Nothing Then Throw ObjectClosed()
            _table.Dispose()
            _table = Nothing
        End Sub

        Friend ReadOnly Property Table As DataTable
            Get
                If _table Is Nothing Then Throw ObjectClosed()
                Return _table
            End Get
        End Property

        Friend Function CurrentRow() As DataRow
            Dim t = Table
            If _position < 0 OrElse _position >= t.Rows.Count Then Throw NoCurrentRecord()
            Return t.Rows(_position)
        End Function

        ''' <summary>The number of records; -1 for a forward-only or dynamic server cursor, as in ADO.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Dim t = Table
                If _cursorLocation <> CursorLocationEnum.adUseClient AndAlso
                   (_cursorType = CursorTypeEnum.adOpenForwardOnly OrElse _cursorType = CursorTypeEnum.adOpenDynamic) Then Return -1
                Return t.Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return _position >= Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return _position < 0 OrElse Table.Rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Dim t = Table
                Return New Fields(Me)
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw NoCurrentRecord()
            _position += 1
        End Sub

        Public Sub MoveFirst()
            Dim t = Table
            _position = 0
        End Sub
    End Class

End Namespace
