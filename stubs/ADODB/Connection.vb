' Stand-in for the COM ADO Connection (ADODB): there is no COM here, so it opens a System.Data.SqlClient connection.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace ADODB

    Public Class Connection
        Private _sql As SqlConnection

        Public Property ConnectionString As String = ""
        Public Property CommandTimeout As Integer = 30
        Public Property ConnectionTimeout As Integer = 15

        Public ReadOnly Property State As Integer
            Get
                If _sql IsNot Nothing AndAlso _sql.State <> ConnectionState.Closed Then
                    Return ObjectStateEnum.adStateOpen
                End If
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Friend ReadOnly Property SqlConnection As SqlConnection
            Get
                Return _sql
            End Get
        End Property

        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
            If State = ObjectStateEnum.adStateOpen Then Throw ObjectOpen()
            If Not String.IsNullOrEmpty(ConnectionString) Then Me.ConnectionString = ConnectionString
            Dim sql As New SqlConnection(ToSqlClient(Me.ConnectionString, UserID, Password, ConnectionTimeout))
            sql.Open()
            _sql = sql
        End Sub

        Public Sub Close()
            If State <> ObjectStateEnum.adStateOpen Then Throw ObjectClosed()
            _sql.Dispose()
            _sql = Nothing
        End Sub

        ' OLE DB keywords that SqlClient spells differently.
        Private Shared ReadOnly Renamed As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Use Encryption for Data", "Encrypt"},
            {"Trust Server Certificate", "TrustServerCertificate"},
            {"Location", "Data Source"}
        }

        ''' <summary>Turns an OLE DB connection string into a SqlClient one: drops Provider=... and the keywords SqlClient does not know.</summary>
        Friend Shared Function ToSqlClient(oleDb As String, userId As String, password As String, connectTimeout As Integer) As String
            Dim source As New DbConnectionStringBuilder()
            source.ConnectionString = oleDb
            Dim target As New SqlConnectionStringBuilder()
            Dim timeoutGiven As Boolean = False
            For Each key As String In source.Keys
                If String.Equals(key, "Provider", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim name As String = key
                If Renamed.ContainsKey(key) Then name = Renamed(key)
                Try
                    target(name) = source(key)
                    If name.IndexOf("Timeout", StringComparison.OrdinalIgnoreCase) >= 0 Then timeoutGiven = True
                Catch ex As ArgumentException
                    ' an OLE DB-only keyword (Auto Translate, Tag with column collation..., etc.): SqlClient has no use for it
                Catch ex As FormatException
                End Try
            Next
            If Not String.IsNullOrEmpty(userId) Then target.UserID = userId
            If Not String.IsNullOrEmpty(password) Then target.Password = password
            If Not timeoutGiven Then target.ConnectTimeout = connectTimeout
            Return target.ConnectionString
        End Function
    End Class

End Namespace
