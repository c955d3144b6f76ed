''' <summary>
''' Wraps a BasBE100.BasBEModelo created in the constructor and exposes its code, description and
''' brand as Selectable pass-through properties.
''' </summary>
Public Class Modelo

    Private _obj As BasBE100.BasBEModelo


    Public Sub New()
        Me._obj = New BasBE100.BasBEModelo() 'Inicializar o objecto.
    End Sub

    <Decoration("Selectable")>
    Public Property Modelo() As String
        Get
            Return _obj.Modelo
        End Get
        Set(ByVal value As String)
            _obj.Modelo = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property Descricao() As String
        Get
            Return _obj.Descricao
        End Get
        Set(ByVal value As String)
            _obj.Descricao = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the brand as a plain string code on the model; nothing here checks it against an
    ''' existing Marca.
    ''' </summary>
    <Decoration("Selectable")>
    Public Property Marca() As String
        Get
            Return _obj.Marca
        End Get
        Set(ByVal value As String)
            _obj.Marca = value
        End Set
    End Property


End Class
