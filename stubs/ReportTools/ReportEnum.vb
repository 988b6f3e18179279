' Stand-in for the report writer library (ReportTools): column alignment of the PDF and Word reports.
Namespace ReportTools.[Shared]
    Public Class ReportEnum
        Public Enum Align
            Left
            Right
        End Enum
    End Class
End Namespace
