Namespace MonoFlat
''' <summary>
''' A Label subclass that adds no members of its own.
''' </summary>
Public Class MonoFlat_HeaderLabel
    Inherits Label
End Class
End Namespace
