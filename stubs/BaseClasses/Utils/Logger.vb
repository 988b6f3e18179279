' Stand-in for the generated code's runtime library (BaseClasses): the error log (to the trace listeners; the host's log).
Namespace BaseClasses.Utils
    Public Class Logger
        Public Shared Sub LogException(ex As Exception)
            Diagnostics.Trace.TraceError(ex.ToString())
        End Sub
    End Class
End Namespace
