Imports System.Data.SqlClient

''' <summary>
''' This PC's print settings, kept in GBDATA by computer name: the print interval, whether the
''' branch filter is on, and per branch whether it prints, on which printer and which copies.
''' </summary>
Public Module PrintingSettingsRepository

    ''' <summary>
    ''' This default is used when this PC has no row or a NULL interval. It is also written into a
    ''' PC row that SavePcSetting has to create.
    ''' </summary>
    Friend Const DefaultPrintIntervalMinutes As Integer = 5

    Public Function CreateGBDataConnection() As SqlConnection
        ' Every method here opens its own connection from the SSLDOT7 setting and disposes it
        ' before returning, so no connection is shared between calls.
        Return New SqlConnection(My.Settings.SSLDOT7)
    End Function

    Public Function CurrentComputerName() As String
        ' The machine name keys this PC's rows. BuildBranchFilterSql instead matches HOST_NAME(),
        ' the client's workstation ID, which is the machine name unless the connection string sets
        ' another.
        Return Environment.MachineName
    End Function

    Public Function GetPrintIntervalMinutes() As Integer
        Dim minutes As Object = ReadPcSetting("PrintIntervalMinutes")
        ' ExecuteScalar gives Nothing when this PC has no row and DBNull when the column is NULL.
        ' Both fall back to the default of 5 minutes.
        If minutes Is Nothing OrElse minutes Is DBNull.Value Then Return DefaultPrintIntervalMinutes
        Return CInt(minutes)
    End Function

    Public Sub SavePrintIntervalMinutes(minutes As Integer, userName As String)
        SavePcSetting("PrintIntervalMinutes", minutes, userName)
    End Sub

    Public Sub SaveBranchFilterEnabled(enabled As Boolean, userName As String)
        SavePcSetting("BranchFilterEnabled", enabled, userName)
    End Sub

    ''' <summary>This PC's saved branches by branch code, compared ignoring case.</summary>
    Public Function GetBranchSettings() As Dictionary(Of String, BranchPrintSettings)
        ' When two rows differ only in case, the last one read replaces the earlier, because the
        ' assignment below overwrites instead of adding.
        Dim result As New Dictionary(Of String, BranchPrintSettings)(StringComparer.OrdinalIgnoreCase)

        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            Using command As New SqlCommand("SELECT BranchCode, PrinterName, PrintDistribution, PrintWarehouse, PrintCustomer, IsActive " &
                                            "FROM [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] WHERE ComputerName = @ComputerName", connection)
                command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Codes and printer names are trimmed, so a padded code still matches a
                        ' trimmed one. CBool throws on a NULL flag, so the four flag columns must
                        ' hold values.
                        Dim setting As New BranchPrintSettings With {
                            .BranchCode = reader("BranchCode").ToString().Trim(),
                            .PrinterName = reader("PrinterName").ToString().Trim(),
                            .PrintDistribution = CBool(reader("PrintDistribution")),
                            .PrintWarehouse = CBool(reader("PrintWarehouse")),
                            .PrintCustomer = CBool(reader("PrintCustomer")),
                            .IsActive = CBool(reader("IsActive"))
                        }
                        result(setting.BranchCode) = setting
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>The saved branches and the branches of the printed invoices, each once, in order.</summary>
    Public Function GetKnownBranches() As List(Of String)
        ' The SortedSet drops duplicates that differ in case or padding, which UNION may keep. It
        ' sorts ordinally ignoring case, giving for example br02, BR10, Br3.
        Dim branches As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            ' Branches come from two places: this PC's saved settings, and invoices printed on any
            ' PC.
            Using command As New SqlCommand("SELECT BranchCode FROM [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] WHERE ComputerName = @ComputerName " &
                                            "UNION SELECT Branch FROM [GBDATA].[dbo].[INVOICE_PRINTED_DETAILS] WHERE Branch IS NOT NULL", connection)
                command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim branch As String = reader(0).ToString().Trim()
                        ' Codes that are empty after trimming are skipped.
                        If branch <> "" Then branches.Add(branch)
                    End While
                End Using
            End Using
        End Using

        Return branches.ToList()
    End Function

    Public Function ResolveBranchSettings(branchCode As String, savedSettings As Dictionary(Of String, BranchPrintSettings)) As BranchPrintSettings
        Dim setting As BranchPrintSettings = Nothing
        ' branchCode must not be Nothing, because Trim is called on it. A Nothing savedSettings
        ' makes every branch fall through to CreateDefault.
        If savedSettings IsNot Nothing AndAlso savedSettings.TryGetValue(branchCode.Trim(), setting) Then Return setting
        Return BranchPrintSettings.CreateDefault(branchCode.Trim())
    End Function

    ''' <summary>
    ''' Each setting is an upsert: an UPDATE of this PC's row, then an INSERT only when no row
    ''' matched. Settings are written one by one with no transaction, so a failure partway leaves
    ''' the earlier ones saved.
    ''' </summary>
    Public Sub SaveBranchSettings(settings As List(Of BranchPrintSettings), userName As String)
        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            For Each setting As BranchPrintSettings In settings
                Using command As New SqlCommand("UPDATE [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] SET PrinterName = @PrinterName, " &
                                                "PrintDistribution = @PrintDistribution, PrintWarehouse = @PrintWarehouse, PrintCustomer = @PrintCustomer, " &
                                                "IsActive = @IsActive, UpdatedBy = @UserName, UpdatedAt = GETDATE() " &
                                                "WHERE ComputerName = @ComputerName AND BranchCode = @BranchCode", connection)
                    AddBranchParameters(command, setting, userName)
                    ' ExecuteNonQuery returns the number of rows changed, so a count above zero
                    ' means the row existed. Continue For leaves the Using block, which disposes
                    ' the command, and skips the INSERT.
                    If command.ExecuteNonQuery() > 0 Then Continue For
                End Using

                Using command As New SqlCommand("INSERT INTO [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] (ComputerName, BranchCode, PrinterName, " &
                                                "PrintDistribution, PrintWarehouse, PrintCustomer, IsActive, UpdatedBy, UpdatedAt) VALUES (@ComputerName, " &
                                                "@BranchCode, @PrinterName, @PrintDistribution, @PrintWarehouse, @PrintCustomer, @IsActive, @UserName, GETDATE())", connection)
                    AddBranchParameters(command, setting, userName)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Codes are matched as given, without trimming. A code with no row for this PC deletes nothing
    ''' and raises no error.
    ''' </summary>
    Public Sub DeleteBranchSettings(branchCodes As List(Of String))
        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            For Each branchCode As String In branchCodes
                Using command As New SqlCommand("DELETE FROM [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] WHERE ComputerName = @ComputerName AND BranchCode = @BranchCode", connection)
                    command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                    command.Parameters.AddWithValue("@BranchCode", branchCode)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A condition appended to the queue's SQL: "" until the branch filter is enabled for this PC,
    ''' then one that keeps the branches this PC prints. It is answered by the server for the
    ''' connecting PC (HOST_NAME()), so it holds no value of its own.
    ''' </summary>
    Public Function BuildBranchFilterSql(tableAlias As String) As String
        Dim enabled As Object = ReadPcSetting("BranchFilterEnabled")
        ' A missing PC row or a NULL flag counts as disabled, so the queue stays unfiltered until
        ' SaveBranchFilterEnabled(True) has run on this PC.
        If enabled Is Nothing OrElse enabled Is DBNull.Value OrElse Not CBool(enabled) Then Return ""

        ' With tableAlias "d" this yields " AND d.Branch IN (...)", with a leading space so it can
        ' follow a WHERE clause. Once the filter is enabled, a branch with no active saved row is
        ' left out of the queue, even though ResolveBranchSettings would give it defaults.
        Return " AND " & tableAlias & ".Branch IN (SELECT BranchCode FROM [GBDATA].[dbo].[PRINT_SETTINGS_BRANCH] " &
               "WHERE ComputerName = HOST_NAME() AND IsActive = 1)"
    End Function

    ''' <summary>
    ''' The same parameter names serve both the UPDATE and the INSERT. A Nothing printer name is
    ''' stored as "", but userName must not be Nothing, because SqlClient treats a parameter whose
    ''' value is Nothing as not supplied.
    ''' </summary>
    Private Sub AddBranchParameters(command As SqlCommand, setting As BranchPrintSettings, userName As String)
        command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
        command.Parameters.AddWithValue("@BranchCode", setting.BranchCode)
        command.Parameters.AddWithValue("@PrinterName", If(setting.PrinterName, ""))
        command.Parameters.AddWithValue("@PrintDistribution", setting.PrintDistribution)
        command.Parameters.AddWithValue("@PrintWarehouse", setting.PrintWarehouse)
        command.Parameters.AddWithValue("@PrintCustomer", setting.PrintCustomer)
        command.Parameters.AddWithValue("@IsActive", setting.IsActive)
        command.Parameters.AddWithValue("@UserName", userName)
    End Sub

    Private Function ReadPcSetting(columnName As String) As Object
        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            ' The column name is concatenated into the SQL rather than bound, so callers pass only
            ' fixed names. ExecuteScalar returns the first column of the first row.
            Using command As New SqlCommand("SELECT " & columnName & " FROM [GBDATA].[dbo].[PRINT_SETTINGS_PC] WHERE ComputerName = @ComputerName", connection)
                command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Sets one column of this PC's row, adding the row with the defaults first when it is missing.</summary>
    Private Sub SavePcSetting(columnName As String, value As Object, userName As String)
        Using connection As SqlConnection = CreateGBDataConnection()
            connection.Open()
            ' For a PC with no row, SaveBranchFilterEnabled(True) first inserts the machine name,
            ' 5 and 0, and the UPDATE below then sets BranchFilterEnabled to 1. For an existing
            ' row this INSERT adds nothing.
            Using command As New SqlCommand("INSERT INTO [GBDATA].[dbo].[PRINT_SETTINGS_PC] (ComputerName, PrintIntervalMinutes, BranchFilterEnabled, UpdatedBy, UpdatedAt) " &
                                            "SELECT @ComputerName, @Interval, 0, @UserName, GETDATE() " &
                                            "WHERE NOT EXISTS (SELECT 1 FROM [GBDATA].[dbo].[PRINT_SETTINGS_PC] WHERE ComputerName = @ComputerName)", connection)
                command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                command.Parameters.AddWithValue("@Interval", DefaultPrintIntervalMinutes)
                command.Parameters.AddWithValue("@UserName", userName)
                command.ExecuteNonQuery()
            End Using

            ' The two statements run without a transaction, so if this UPDATE fails, a row just
            ' created keeps its defaults.
            Using command As New SqlCommand("UPDATE [GBDATA].[dbo].[PRINT_SETTINGS_PC] SET " & columnName & " = @Value, UpdatedBy = @UserName, UpdatedAt = GETDATE() " &
                                            "WHERE ComputerName = @ComputerName", connection)
                command.Parameters.AddWithValue("@Value", value)
                command.Parameters.AddWithValue("@UserName", userName)
                command.Parameters.AddWithValue("@ComputerName", CurrentComputerName())
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
