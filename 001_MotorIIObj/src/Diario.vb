''' <summary>
''' Empty class with no members; it only declares the Diario type.
''' </summary>
Public Class Diario

End Class
