Option Strict On
Option Explicit On


Partial Public Class EmailHeader
End Class
