''' <summary>
''' Holds one branch's print configuration: the target printer, which of the three copy types to
''' print, and active/default flags. The property initializers enable every copy and mark the
''' settings active, and CreateDefault applies those same values plus an empty printer name.
''' </summary>
Public Class BranchPrintSettings

    Public Property BranchCode As String
    Public Property PrinterName As String
    Public Property PrintDistribution As Boolean = True
    Public Property PrintWarehouse As Boolean = True
    Public Property PrintCustomer As Boolean = True
    Public Property IsActive As Boolean = True
    Public Property IsDefault As Boolean = False

    ''' <summary>
    ''' Builds labels only for the enabled copies, always in the order warehouse, distribution,
    ''' customer. Returns an empty list when all three are off.
    ''' </summary>
    Public Function GetCopyTypes() As List(Of String)
        Dim result As New List(Of String)

        If PrintWarehouse Then
            result.Add("Warehouse Copy")
        End If

        If PrintDistribution Then
            result.Add("Distribution Copy")
        End If

        If PrintCustomer Then
            result.Add("Customer Copy")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives an empty printer name rather than Nothing, with all copy types enabled.
    ''' </summary>
    Public Shared Function CreateDefault(branchCode As String) As BranchPrintSettings
        Return New BranchPrintSettings With {
            .BranchCode = branchCode,
            .PrinterName = "",
            .PrintDistribution = True,
            .PrintWarehouse = True,
            .PrintCustomer = True,
            .IsActive = True,
            .IsDefault = False
        }
    End Function

End Class
