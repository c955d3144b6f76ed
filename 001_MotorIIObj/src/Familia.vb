''' <summary>
''' Creates a BasBE100.BasBEFamilia in its constructor and passes the code and description straight
''' through to it, with no checks in either direction.
''' </summary>
Public Class Familia

    Private _obj As BasBE100.BasBEFamilia

    Public Sub New()
        Me._obj = New BasBE100.BasBEFamilia 'Inicializar o objecto.
    End Sub


    Public Property Familia() As String
        Get
            Return Me._obj.Familia
        End Get
        Set(ByVal Value As String)
            Me._obj.Familia = Value
        End Set
    End Property

    Public Property Descricao() As String
        Get
            Return Me._obj.Descricao
        End Get
        Set(ByVal Value As String)
            Me._obj.Descricao = Value
        End Set
    End Property

End Class
