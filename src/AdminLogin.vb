Imports System.Data.SqlClient

Public Class AdminLogin

    ''' <summary>
    ''' Set only after a successful validation, so a caller that reads AuthenticatedUserName after
    ''' Cancel or a failed attempt gets an empty string.
    ''' </summary>
    Private authenticatedUserNameValue As String = ""

    Public ReadOnly Property AuthenticatedUserName As String
        Get
            Return authenticatedUserNameValue
        End Get
    End Property

    Private Sub AdminLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBoxUsername.Focus()
    End Sub

    Private Sub ButtonLogin_Click(sender As Object, e As EventArgs) Handles ButtonLogin.Click
        ' The user name is trimmed but the password is taken exactly as typed, so any leading or
        ' trailing spaces in the password are part of the comparison.
        Dim userName As String = TextBoxUsername.Text.Trim()
        Dim password As String = TextBoxPassword.Text

        If userName = "" Then
            MessageBox.Show("Please enter your username.", "Login Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxUsername.Focus()
            Exit Sub
        End If

        If password = "" Then
            MessageBox.Show("Please enter your password.", "Login Required", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TextBoxPassword.Focus()
            Exit Sub
        End If

        ' Connection failures, schema lookup failures and missing-column exceptions all land in
        ' the Catch block. The form stays open and DialogResult is left unchanged.
        Try
            If ValidateAdministrator(userName, password) Then
                authenticatedUserNameValue = userName
                ' Setting DialogResult to OK lets the code that called ShowDialog see success and
                ' then read AuthenticatedUserName.
                DialogResult = DialogResult.OK
                Close()
            Else
                MessageBox.Show("Invalid login or this user is not an administrator.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TextBoxPassword.Clear()
                TextBoxPassword.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to validate administrator login: " & ex.Message, "Login Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Opens a connection, finds the actual column names of dbo.Users, then counts the rows that
    ''' match all three values. An InvalidOperationException is thrown when a required column cannot
    ''' be found.
    ''' </summary>
    Private Function ValidateAdministrator(userName As String, password As String) As Boolean
        Using connection As SqlConnection = PrintingSettingsRepository.CreateGBDataConnection()
            connection.Open()

            Dim columns = LoadUserColumns(connection)
            ' Candidates are tried in the listed order, and the first one found wins. For example,
            ' if the table has both LoginName and EmployeeID, LoginName is chosen.
            Dim userNameColumn = FindColumn(columns, "UserName", "Username", "UserID", "UserId", "LoginName", "LoginID", "EmployeeID", "EmployeeNo")
            Dim passwordColumn = FindColumn(columns, "Password", "UserPassword", "PassWord", "UserPass", "Pass")
            Dim userPositionColumn = FindColumn(columns, "UserPosition")

            If userNameColumn = "" Then
                Throw New InvalidOperationException("No username column was found in GBDATA.dbo.Users.")
            End If

            If passwordColumn = "" Then
                Throw New InvalidOperationException("No password column was found in GBDATA.dbo.Users.")
            End If

            If userPositionColumn = "" Then
                Throw New InvalidOperationException("No UserPosition column was found in GBDATA.dbo.Users.")
            End If

            ' Column names cannot be passed as parameters, so they are spliced into the SQL in
            ' bracket-quoted form while the values stay parameters. The position is trimmed and
            ' uppercased, so " administrator " matches. The user name is trimmed but not
            ' uppercased, and the password is compared without trimming.
            Dim sql As String = _
                "SELECT COUNT(1) " & _
                "FROM [GBDATA].[dbo].[Users] WITH (NOLOCK) " & _
                "WHERE UPPER(LTRIM(RTRIM(CONVERT(NVARCHAR(100), " & QuoteIdentifier(userPositionColumn) & ")))) = @UserPosition " & _
                "AND LTRIM(RTRIM(CONVERT(NVARCHAR(255), " & QuoteIdentifier(userNameColumn) & "))) = @UserName " & _
                "AND CONVERT(NVARCHAR(4000), " & QuoteIdentifier(passwordColumn) & ") = @Password"

            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddWithValue("@UserPosition", "ADMINISTRATOR")
                command.Parameters.AddWithValue("@UserName", userName)
                command.Parameters.AddWithValue("@Password", password)

                ' Any count above zero means success, so duplicate matching rows still pass.
                Return CInt(command.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists the column names of GBDATA's dbo.Users. If the table does not exist, the list is
    ''' empty, every FindColumn call returns "", and ValidateAdministrator throws.
    ''' </summary>
    Private Function LoadUserColumns(connection As SqlConnection) As List(Of String)
        Dim columns As New List(Of String)

        Using command As New SqlCommand( _
            "SELECT COLUMN_NAME " & _
            "FROM [GBDATA].INFORMATION_SCHEMA.COLUMNS " & _
            "WHERE TABLE_SCHEMA = 'dbo' " & _
            "AND TABLE_NAME = 'Users';", connection)

            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    columns.Add(reader("COLUMN_NAME").ToString())
                End While
            End Using
        End Using

        Return columns
    End Function

    ''' <summary>
    ''' Runs two passes. The first is an exact case-insensitive match over all candidates. The
    ''' second ignores underscores and spaces, so a column named User_Name only matches the
    ''' candidate UserName in the second pass. Returns "" when nothing matches.
    ''' </summary>
    Private Function FindColumn(columns As List(Of String), ParamArray candidates() As String) As String
        For Each candidate In candidates
            For Each columnName In columns
                If String.Equals(columnName, candidate, StringComparison.OrdinalIgnoreCase) Then
                    Return columnName
                End If
            Next
        Next

        For Each candidate In candidates
            Dim normalizedCandidate = NormalizeColumnName(candidate)

            For Each columnName In columns
                If NormalizeColumnName(columnName) = normalizedCandidate Then
                    Return columnName
                End If
            Next
        Next

        Return ""
    End Function

    Private Function NormalizeColumnName(value As String) As String
        ' Maps Nothing to "" so that the comparison in FindColumn does not throw.
        If value Is Nothing Then Return ""
        Return value.Replace("_", "").Replace(" ", "").ToUpperInvariant()
    End Function

    Private Function QuoteIdentifier(identifier As String) As String
        ' Doubles any closing bracket so the whole name stays inside one pair of brackets. For
        ' example, a]b becomes [a]]b].
        Return "[" & identifier.Replace("]", "]]") & "]"
    End Function

End Class
