''' <summary>
''' Inherits GlobalConfig and adds no members.
''' </summary>
Public Class Funcionarios
    Inherits GlobalConfig


End Class
