Namespace BaseClasses
    Public Interface ISingleton
    End Interface
End Namespace
