Option Strict On
Option Explicit On


Imports ValraNix.UI
Namespace Global.ValraNix
Partial Public Class [Global]
End Class
End Namespace
