Option Strict On
Option Explicit On

Namespace Controls.EditProducts

Public Class ProductsRecordControl
        Inherits BaseProductsRecordControl

End Class

End Namespace
