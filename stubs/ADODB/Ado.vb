' Stand-in for the COM ADO library (ADODB): there is no COM here, so Form1's connections, commands and client-side
' recordsets run on System.Data.SqlClient. Enum values are ADO's own.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockOptimistic = 3
    End Enum

    Public Enum DataTypeEnum
        adVarWChar = 202
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Friend Sql As SqlConnection

        Public ReadOnly Property State As Integer
            Get
                Return If(Sql Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ' an OLE DB connection string without Provider and the keywords SqlClient does not know
        Public Sub Open(ConnectionString As String)
            If Sql IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.", &H800A0E79)
            Dim source As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
            Dim target As New SqlConnectionStringBuilder()
            For Each key As String In source.Keys
                If String.Equals(key, "Provider", StringComparison.OrdinalIgnoreCase) Then Continue For
                Try
                    target(key) = source(key)
                Catch ex As ArgumentException
                End Try
            Next
            Dim c As New SqlConnection(target.ConnectionString)
            c.Open()
            Sql = c
        End Sub

        Public Sub Close()
            ' Closing an already closed connection does nothing here, unlike ADO, which raises an
            ' error.
            Sql?.Dispose()
            Sql = Nothing
        End Sub
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Inherits List(Of Parameter)

        Public Sub Append(Item As Parameter)
            Add(Item)
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters()

        ''' <summary>
        ''' Direction is accepted but dropped, so every parameter goes to SQL Server as input,
        ''' unlike ADO, which honours output and return-value directions.
        ''' </summary>
        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Size = Size, .Value = Value}
        End Function

        ' each ? outside '...', "..." and [...] becomes @p1, @p2 ..., bound to the parameters in order
        Friend Function ToSqlCommand() As SqlCommand
            Dim sql As New StringBuilder()
            Dim n As Integer = 0
            Dim closing As Char = Nothing ' the quote that ends the literal we are in ('' and "" close and reopen it)
            For Each c As Char In CommandText
                If closing <> Nothing Then
                    If c = closing Then closing = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    closing = c
                ElseIf c = "["c Then
                    closing = "]"c
                ElseIf c = "?"c Then
                    n += 1
                    sql.Append("@p").Append(n)
                    Continue For
                End If
                sql.Append(c)
            Next
            Dim cmd As New SqlCommand(sql.ToString(), ActiveConnection?.Sql)
            For i = 0 To Parameters.Count - 1
                Dim p As New SqlParameter("@p" & (i + 1), If(Parameters(i).Value, DBNull.Value))
                If Parameters(i).Type = DataTypeEnum.adVarWChar Then p.SqlDbType = SqlDbType.NVarChar
                If Parameters(i).Size > 0 Then p.Size = Parameters(i).Size
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function
    End Class

    Public Class Field
        Private ReadOnly _owner As Recordset, _ordinal As Integer

        Friend Sub New(owner As Recordset, ordinal As Integer)
            _owner = owner
            _ordinal = ordinal
        End Sub

        ' DBNull.Value for NULL, as in ADO
        Public ReadOnly Property Value As Object
            Get
                Return _owner.Current()(_ordinal)
            End Get
        End Property
    End Class

    ' a client cursor: the rows of the first result set that has columns, held in memory
    Public Class Recordset
        Private _names As List(Of String), Rows As List(Of Object()), Position As Integer

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        Public ReadOnly Property State As Integer
            Get
                Return If(Rows Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ' Source: SQL text to run on ActiveConnection, or a Command with its own connection
        Public Sub Open(Source As Object, Optional ActiveConnection As Connection = Nothing, Optional CursorType As CursorTypeEnum = Nothing, Optional LockType As LockTypeEnum = Nothing)
            If Rows IsNot Nothing Then Throw New COMException("Operation is not allowed when the object is open.", &H800A0E79)
            Dim command = TryCast(Source, Command)
            Dim names As List(Of String) = Nothing, found As New List(Of Object())
            ' All rows are read into memory whatever CursorLocation, CursorType and LockType say,
            ' unlike ADO, where these settings choose the kind of cursor.
            Using cmd = If(command?.ToSqlCommand(), New SqlCommand(CStr(Source), ActiveConnection?.Sql)), reader = cmd.ExecuteReader()
                Do ' later result sets are read through so that their errors surface
                    Dim keep = names Is Nothing AndAlso reader.FieldCount > 0
                    If keep Then names = Enumerable.Range(0, reader.FieldCount).Select(AddressOf reader.GetName).ToList()
                    While reader.Read()
                        If Not keep Then Continue While
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        found.Add(values)
                    End While
                Loop While reader.NextResult()
            End Using
            _names = If(names, New List(Of String))
            Rows = found
            Position = 0
        End Sub

        Public Sub Close()
            ' Closing an already closed recordset does nothing here, unlike ADO, which raises an
            ' error.
            Rows = Nothing
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                ' This is always the row count, unlike ADO, which returns -1 when the cursor
                ' cannot tell, as with a forward-only server cursor.
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            Current()
            Position += 1
        End Sub

        Friend Function Current() As Object()
            If EOF Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", &H800A0BCD)
            Return Rows(Position)
        End Function

        Public ReadOnly Property Fields(Name As String) As Field
            Get
                ' Only a name is accepted here, whereas ADO's Fields also takes an ordinal.
                Dim i = _names.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                Return New Field(Me, i)
            End Get
        End Property
    End Class

End Namespace
