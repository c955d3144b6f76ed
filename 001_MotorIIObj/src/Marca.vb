''' <summary>
''' Wraps a BasBE100.BasBEMarca created in the constructor. Both properties are tagged Selectable
''' and read and write the wrapped object's fields without validation.
''' </summary>
Public Class Marca

    Private _obj As BasBE100.BasBEMarca

    Public Sub New()
        Me._obj = New BasBE100.BasBEMarca 'Inicializar o objecto.
    End Sub

    <Decoration("Selectable")>
    Property Marca() As String
        Get
            Return Me._obj.Marca
        End Get
        Set(ByVal Value As String)
            Me._obj.Marca = Value
        End Set
    End Property

    <Decoration("Selectable")>
    Property Descricao() As String
        Get
            Return Me._obj.Descricao
        End Get
        Set(ByVal Value As String)
            Me._obj.Descricao = Value
        End Set
    End Property

End Class
