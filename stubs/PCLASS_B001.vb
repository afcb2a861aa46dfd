' Stand-in for the maker's library PCLASS_B001, which is not to be had: clsTTrace writes to the trace.
Namespace PCLASS_B001.pub
    Public Class clsTTrace
        Public Shared Sub TraceError(ByVal ex As Exception)
            Trace.TraceError(ex.ToString())
        End Sub
    End Class
End Namespace
