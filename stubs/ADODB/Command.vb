' Stand-in for the COM ADO Command, Parameters and Parameter (ADODB): there is no COM here, so a Command becomes a SqlCommand
' whose positional ? markers are rewritten to @p1, @p2 ... and bound in order.
Imports System.Data.SqlClient
Imports System.Text

Namespace ADODB

    Public Class Parameter
        Public Property Name As String = ""
        Public Property Type As DataTypeEnum = DataTypeEnum.adEmpty
        Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Implements IEnumerable

        Private ReadOnly _items As New List(Of Parameter)

        Public Sub Append(Item As Object)
            Dim p = TryCast(Item, Parameter)
            If p Is Nothing Then Throw New ArgumentException("Append takes a Parameter.", NameOf(Item))
            _items.Add(p)
        End Sub

        Public Sub Delete(Index As Object)
            _items.Remove(Me(Index))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Parameter
            Get
                If TypeOf Index Is String Then
                    For Each p In _items
                        If String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return p
                    Next
                    Throw ItemNotFound()
                End If
                Dim i As Integer = CInt(Index)
                If i < 0 OrElse i >= _items.Count Then Throw ItemNotFound()
                Return _items(i)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Command
        Private _connection As Connection

        Public Property CommandText As String = ""
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New Parameters()

        ''' <summary>A Connection, or a connection string (then the command opens a connection of its own).</summary>
        Public Property ActiveConnection As Object
            Get
                Return _connection
            End Get
            Set(value As Object)
                If IsMissing(value) Then
                    _connection = Nothing
                ElseIf TypeOf value Is Connection Then
                    _connection = DirectCast(value, Connection)
                ElseIf TypeOf value Is String Then
                    Dim c As New Connection()
                    c.Open(CStr(value))
                    _connection = c
                Else
                    Throw BadConnection()
                End If
            End Set
        End Property

        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = If(TypeOf Value Is System.Reflection.Missing, Nothing, Value)}
        End Function

        ''' <summary>Builds the SqlCommand: ? markers outside literals, quoted names and comments become @p1, @p2 ... bound in order.</summary>
        Friend Function ToSqlCommand(connection As Connection) As SqlCommand
            Dim markers As Integer
            Dim text As String = RewriteMarkers(CommandText, markers)
            If markers > Parameters.Count Then Throw MissingParameters()
            Dim cmd As New SqlCommand(text, connection.SqlConnection) With {.CommandTimeout = CommandTimeout}
            If CommandType = CommandTypeEnum.adCmdStoredProc Then cmd.CommandType = Data.CommandType.StoredProcedure
            Dim n As Integer = 0
            For Each p As Parameter In Parameters
                n += 1
                Dim sp As New SqlParameter("@p" & n, If(p.Value, DBNull.Value))
                Dim t As SqlDbType
                If TryMapType(p.Type, t) Then sp.SqlDbType = t
                If p.Size > 0 Then sp.Size = p.Size
                sp.Direction = MapDirection(p.Direction)
                cmd.Parameters.Add(sp)
            Next
            Return cmd
        End Function

        Friend Shared Function RewriteMarkers(sql As String, ByRef count As Integer) As String
            count = 0
            If sql Is Nothing Then Return ""
            Dim sb As New StringBuilder(sql.Length + 16)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                Dim nxt As Char = If(i + 1 < sql.Length, sql(i + 1), ChrW(0))
                If c = "'"c OrElse c = """"c OrElse c = "["c Then
                    ' string literal, quoted identifier or bracketed identifier: copy to its closing quote ('' "" ]] escape it)
                    Dim closing As Char = If(c = "["c, "]"c, c)
                    sb.Append(c)
                    i += 1
                    While i < sql.Length
                        sb.Append(sql(i))
                        If sql(i) = closing Then
                            If i + 1 < sql.Length AndAlso sql(i + 1) = closing Then
                                sb.Append(closing)
                                i += 2
                                Continue While
                            End If
                            i += 1
                            Exit While
                        End If
                        i += 1
                    End While
                ElseIf c = "-"c AndAlso nxt = "-"c Then
                    Dim e As Integer = sql.IndexOf(ControlChars.Lf, i)
                    If e < 0 Then e = sql.Length Else e += 1
                    sb.Append(sql, i, e - i)
                    i = e
                ElseIf c = "/"c AndAlso nxt = "*"c Then
                    ' T-SQL block comments nest
                    Dim depth As Integer = 0
                    Dim start As Integer = i
                    While i < sql.Length
                        If sql(i) = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                            depth += 1 : i += 2
                        ElseIf sql(i) = "*"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "/"c Then
                            depth -= 1 : i += 2
                            If depth = 0 Then Exit While
                        Else
                            i += 1
                        End If
                    End While
                    sb.Append(sql, start, i - start)
                ElseIf c = "?"c Then
                    count += 1
                    sb.Append("@p").Append(count)
                    i += 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Private Shared Function MapDirection(d As ParameterDirectionEnum) As ParameterDirection
            Select Case d
                Case ParameterDirectionEnum.adParamOutput : Return ParameterDirection.Output
                Case ParameterDirectionEnum.adParamInputOutput : Return ParameterDirection.InputOutput
                Case ParameterDirectionEnum.adParamReturnValue : Return ParameterDirection.ReturnValue
                Case Else : Return ParameterDirection.Input
            End Select
        End Function

        Private Shared Function TryMapType(t As DataTypeEnum, ByRef result As SqlDbType) As Boolean
            Select Case t
                Case DataTypeEnum.adSmallInt : result = SqlDbType.SmallInt
                Case DataTypeEnum.adInteger : result = SqlDbType.Int
                Case DataTypeEnum.adBigInt : result = SqlDbType.BigInt
                Case DataTypeEnum.adTinyInt, DataTypeEnum.adUnsignedTinyInt : result = SqlDbType.TinyInt
                Case DataTypeEnum.adSingle : result = SqlDbType.Real
                Case DataTypeEnum.adDouble : result = SqlDbType.Float
                Case DataTypeEnum.adCurrency : result = SqlDbType.Money
                Case DataTypeEnum.adDecimal, DataTypeEnum.adNumeric : result = SqlDbType.Decimal
                Case DataTypeEnum.adBoolean : result = SqlDbType.Bit
                Case DataTypeEnum.adDate, DataTypeEnum.adDBTimeStamp : result = SqlDbType.DateTime
                Case DataTypeEnum.adDBDate : result = SqlDbType.Date
                Case DataTypeEnum.adDBTime : result = SqlDbType.Time
                Case DataTypeEnum.adGUID : result = SqlDbType.UniqueIdentifier
                Case DataTypeEnum.adChar : result = SqlDbType.Char
                Case DataTypeEnum.adWChar : result = SqlDbType.NChar
                Case DataTypeEnum.adVarChar, DataTypeEnum.adLongVarChar : result = SqlDbType.VarChar
                Case DataTypeEnum.adVarWChar, DataTypeEnum.adLongVarWChar, DataTypeEnum.adBSTR : result = SqlDbType.NVarChar
                Case DataTypeEnum.adBinary : result = SqlDbType.Binary
                Case DataTypeEnum.adVarBinary, DataTypeEnum.adLongVarBinary : result = SqlDbType.VarBinary
                Case Else : Return False
            End Select
            Return True
        End Function
    End Class

End Namespace
