' Wraps a BasBECondPagamento created in the constructor and forwards CondPag and Descricao to it.
' Both carry the Selectable decoration, so readers of DecorationAttribute find it on them.
Imports BasBE100

Public Class CondPagamento
    Private _obj As BasBECondPagamento

    Public Sub New()
        _obj = New BasBECondPagamento
    End Sub

    <Decoration("Selectable")>
    Public Property CondPag() As String
        Get
            Return _obj.CondPag
        End Get
        Set(ByVal value As String)
            _obj.CondPag = value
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

End Class
