' Wraps a BasBEArtigoMoeda created in the constructor, exposing Artigo, Moeda, Unidade and six
' Double values PVP1 to PVP6 as pass-through properties, all marked Selectable. getObj hands out
' the same wrapped object, so edits made through the properties and edits made on the returned
' object act on one shared instance.
Imports BasBE100

Public Class _ArtigoMoeda
    ''' <summary>
    ''' Assigned once in the constructor and never replaced.
    ''' </summary>
    Private _obj As BasBEArtigoMoeda

    Public Sub New()
        _obj = New BasBEArtigoMoeda
    End Sub

    <Decoration("Selectable")>
    Public Property Artigo() As String
        Get
            Return _obj.Artigo
        End Get
        Set(ByVal value As String)
            _obj.Artigo = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property Moeda() As String
        Get
            Return _obj.Moeda
        End Get
        Set(ByVal value As String)
            _obj.Moeda = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property Unidade() As String
        Get
            Return _obj.Unidade
        End Get
        Set(ByVal value As String)
            _obj.Unidade = value
        End Set
    End Property

    ''' <summary>
    ''' Each PVP level is a separate Double. Nothing orders them or derives one from another, so
    ''' setting PVP1 leaves PVP2 to PVP6 as they were.
    ''' </summary>
    <Decoration("Selectable")>
    Public Property PVP1() As Double
        Get
            Return _obj.PVP1
        End Get
        Set(ByVal value As Double)
            _obj.PVP1 = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property PVP2() As Double
        Get
            Return _obj.PVP2
        End Get
        Set(ByVal value As Double)
            _obj.PVP2 = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property PVP3() As Double
        Get
            Return _obj.PVP3
        End Get
        Set(ByVal value As Double)
            _obj.PVP3 = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property PVP4() As Double
        Get
            Return _obj.PVP4
        End Get
        Set(ByVal value As Double)
            _obj.PVP4 = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property PVP5() As Double
        Get
            Return _obj.PVP5
        End Get
        Set(ByVal value As Double)
            _obj.PVP5 = value
        End Set
    End Property

    <Decoration("Selectable")>
    Public Property PVP6() As Double
        Get
            Return _obj.PVP6
        End Get
        Set(ByVal value As Double)
            _obj.PVP6 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped object itself rather than building a new one, unlike getObj750 in
    ''' _CentroCusto and _OutraRetencao.
    ''' </summary>
    Public Function getObj() As BasBEArtigoMoeda
        Return _obj
    End Function
End Class
