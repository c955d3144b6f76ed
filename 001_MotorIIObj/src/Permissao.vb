''' <summary>
''' Holds a user, a company and an administrator flag. They can be set together through the
''' three-argument constructor or one at a time through the properties. The empty constructor leaves
''' both strings Nothing and the flag False, and no value is ever checked.
''' </summary>
Public Class Permissao
    Private _utilizador As String
    Private _empresa As String
    Private _isAdministrator As Boolean

    Sub New()

    End Sub

    Sub New(utilizador As String, Empresa As String, IsAdministrator As Boolean)
        _utilizador = utilizador
        _empresa = Empresa
        _isAdministrator = IsAdministrator
    End Sub

    Public Property Utilizador As String
        Get
            Return _utilizador
        End Get
        Set(value As String)
            _utilizador = value
        End Set
    End Property

    Public Property Empresa As String
        Get
            Return _empresa
        End Get
        Set(value As String)
            _empresa = value
        End Set
    End Property

    Public Property IsAdministrator As Boolean
        Get
            Return _isAdministrator
        End Get
        Set(value As Boolean)
            _isAdministrator = value
        End Set
    End Property
End Class
