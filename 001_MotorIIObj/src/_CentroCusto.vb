' Keeps Ano, Centro and Descricao as plain fields and builds a CblBECentroCusto only when
' getObj750 is called, so each call returns a fresh object reflecting the current values.
Imports CblBE100

Public Class _CentroCusto
    Private _ano As String
    Private _centro As String
    Private _descricao As String
    Private _tipoConta As String

    <Decoration("Ano")>
    Public Property Ano() As String
        Get
            Return _ano
        End Get
        Set(ByVal value As String)
            _ano = value
        End Set
    End Property

    <Decoration("Centro")>
    Public Property Centro() As String
        Get
            Return _centro
        End Get
        Set(ByVal value As String)
            _centro = value
        End Set
    End Property

    <Decoration("Descricao")>
    Public Property Descricao() As String
        Get
            Return _descricao
        End Get
        Set(ByVal value As String)
            _descricao = value
        End Set
    End Property

    Public Overridable Function getObj750() As CblBECentroCusto
        Dim obj As New CblBECentroCusto
        ' Ano is held as text and converted here: "15" becomes 15, while non-numeric text such as
        ' "abc" makes CInt throw InvalidCastException.
        obj.Ano = CInt(_ano)
        obj.Centro = _centro
        obj.Descricao = _descricao
        Return obj
    End Function

End Class
