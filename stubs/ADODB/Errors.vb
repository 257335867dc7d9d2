' Stand-in for the COM ADO library's errors (ADODB): there is no COM here, so ADO's error numbers are raised as COMExceptions.
Imports System.Runtime.InteropServices

Namespace ADODB

    Friend Module AdoErrors
        Friend Function ObjectClosed() As COMException
            Return New COMException("Operation is not allowed when the object is closed.", &H800A0E78)
        End Function

        Friend Function ObjectOpen() As COMException
            Return New COMException("Operation is not allowed when the object is open.", &H800A0E79)
        End Function

        Friend Function NoCurrentRecord() As COMException
            Return New COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", &H800A0BCD)
        End Function

        Friend Function ItemNotFound() As COMException
            Return New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
        End Function

        Friend Function BadConnection() As COMException
            Return New COMException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.", &H800A0E7D)
        End Function

        Friend Function MissingParameters() As COMException
            Return New COMException("No value given for one or more required parameters.", &H80040E10)
        End Function

        Friend Function IsMissing(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is System.Reflection.Missing
        End Function
    End Module

End Namespace
