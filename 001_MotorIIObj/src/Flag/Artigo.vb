Imports BasBE100

Namespace Flag
    ''' <summary>
    ''' Flag item: wraps the ERP item and keeps the six sale prices, which the ERP holds in a
    ''' separate price record, beside it. The Decoration texts are the columns Artigos.Flag.GetAll
    ''' reads from Artigo joined with ArtigoMoeda.
    ''' </summary>
    Public Class Artigo
        ''' <summary>
        ''' This is the ERP item that every property other than PVP1 to PVP6 reads and writes
        ''' through. Only the constructor assigns it, so getObj hands back the same instance for the
        ''' life of the wrapper.
        ''' </summary>
        Private _obj As BasBEArtigo
        ''' <summary>
        ''' The six prices start at 0 and are not part of the object getObj returns. Code that saves
        ''' the item must take them from PVP1 to PVP6 on its own.
        ''' </summary>
        Private _pvp1 As Double
        Private _pvp2 As Double
        Private _pvp3 As Double
        Private _pvp4 As Double
        Private _pvp5 As Double
        Private _pvp6 As Double

        ''' <summary>
        ''' Since the item is created here, every property can be used on a fresh instance without a
        ''' null check. The wrapped item starts with whatever defaults BasBEArtigo gives it.
        ''' </summary>
        Public Sub New()
            _obj = New BasBEArtigo
        End Sub

        ''' <summary>
        ''' The texts carry an alias wherever the column name differs from the property name: Iva as
        ''' IVA, ArmazemSugestao as Armazem and ArtigoAnulado as Anulado. Artigo is also qualified
        ''' with its table so it stays unambiguous in the join with ArtigoMoeda.
        ''' </summary>
        <Decoration("Artigo.Artigo as Artigo")>
        Public Property Artigo() As String
            Get
                ' Reads go straight to _obj. A value set on the item returned by getObj therefore
                ' shows here at once.
                Return _obj.Artigo
            End Get
            Set(ByVal value As String)
                _obj.Artigo = value
            End Set
        End Property

        <Decoration("Descricao")>
        Public Property Descricao() As String
            Get
                Return _obj.Descricao
            End Get
            Set(ByVal value As String)
                _obj.Descricao = value
            End Set
        End Property

        <Decoration("Iva as IVA")>
        Public Property IVA() As String
            Get
                Return _obj.IVA
            End Get
            Set(ByVal value As String)
                _obj.IVA = value
            End Set
        End Property

        <Decoration("UnidadeBase")>
        Public Property UnidadeBase() As String
            Get
                Return _obj.UnidadeBase
            End Get
            Set(ByVal value As String)
                _obj.UnidadeBase = value
            End Set
        End Property

        <Decoration("TipoArtigo")>
        Public Property TipoArtigo() As String
            Get
                Return _obj.TipoArtigo
            End Get
            Set(ByVal value As String)
                _obj.TipoArtigo = value
            End Set
        End Property

        ''' <summary>
        ''' The property is called Armazem, but it reads and writes the item's ArmazemSugestao. A
        ''' row value read under the alias Armazem therefore lands in that ERP field.
        ''' </summary>
        <Decoration("ArmazemSugestao as Armazem")>
        Public Property Armazem() As String
            Get
                Return _obj.ArmazemSugestao
            End Get
            Set(ByVal value As String)
                _obj.ArmazemSugestao = value
            End Set
        End Property

        <Decoration("Familia")>
        Public Property Familia() As String
            Get
                Return _obj.Familia
            End Get
            Set(ByVal value As String)
                _obj.Familia = value
            End Set
        End Property

        <Decoration("SubFamilia")>
        Public Property SubFamilia() As String
            Get
                Return _obj.SubFamilia
            End Get
            Set(ByVal value As String)
                _obj.SubFamilia = value
            End Set
        End Property

        <Decoration("Marca")>
        Public Property Marca() As String
            Get
                Return _obj.Marca
            End Get
            Set(ByVal value As String)
                _obj.Marca = value
            End Set
        End Property

        <Decoration("Modelo")>
        Public Property Modelo() As String
            Get
                Return _obj.Modelo
            End Get
            Set(ByVal value As String)
                _obj.Modelo = value
            End Set
        End Property

        ''' <summary>
        ''' The ERP holds the flag as "S" or "N".
        ''' </summary>
        <Decoration("MovStock")>
        Public Property MovStock() As Boolean
            Get
                ' Only a value equal to "S" gives True. "N", Nothing or any other text gives
                ' False.
                Return _obj.MovStock = "S"
            End Get
            Set(ByVal value As Boolean)
                ' Writing always stores one of the two letters. After a read and write back, the
                ' item holds "S" or "N" even if it held some other text before.
                _obj.MovStock = If(value, "S", "N")
            End Set
        End Property

        ''' <summary>
        ''' These prices come from the ArtigoMoeda side of GetAll's join. Setting them changes only
        ''' the private fields and leaves the wrapped item untouched.
        ''' </summary>
        <Decoration("PVP1")>
        Public Property PVP1() As Double
            Get
                Return _pvp1
            End Get
            Set(ByVal value As Double)
                _pvp1 = value
            End Set
        End Property

        <Decoration("PVP2")>
        Public Property PVP2() As Double
            Get
                Return _pvp2
            End Get
            Set(ByVal value As Double)
                _pvp2 = value
            End Set
        End Property

        <Decoration("PVP3")>
        Public Property PVP3() As Double
            Get
                Return _pvp3
            End Get
            Set(ByVal value As Double)
                _pvp3 = value
            End Set
        End Property

        <Decoration("PVP4")>
        Public Property PVP4() As Double
            Get
                Return _pvp4
            End Get
            Set(ByVal value As Double)
                _pvp4 = value
            End Set
        End Property

        <Decoration("PVP5")>
        Public Property PVP5() As Double
            Get
                Return _pvp5
            End Get
            Set(ByVal value As Double)
                _pvp5 = value
            End Set
        End Property

        <Decoration("PVP6")>
        Public Property PVP6() As Double
            Get
                Return _pvp6
            End Get
            Set(ByVal value As Double)
                _pvp6 = value
            End Set
        End Property

        ''' <summary>
        ''' ArtigoAnulado is the column's name in the query. The alias makes it land on Anulado,
        ''' which is the item's own Anulado flag.
        ''' </summary>
        <Decoration("ArtigoAnulado as Anulado")>
        Public Property Anulado() As Boolean
            Get
                Return _obj.Anulado
            End Get
            Set(ByVal value As Boolean)
                _obj.Anulado = value
            End Set
        End Property

        <Decoration("CodBarras")>
        Public Property CodBarras() As String
            Get
                Return _obj.CodBarras
            End Get
            Set(ByVal value As String)
                _obj.CodBarras = value
            End Set
        End Property

        ''' <summary>
        ''' DeduzIva and the properties after it have no Decoration, so they are not among the
        ''' columns GetAll reads. They only pass values to and from the wrapped item, here under the
        ''' ERP name DeduzIVA.
        ''' </summary>
        Public Property DeduzIva() As Boolean
            Get
                Return _obj.DeduzIVA
            End Get
            Set(ByVal value As Boolean)
                _obj.DeduzIVA = value
            End Set
        End Property

        Public Property Desconto() As Double
            Get
                Return _obj.Desconto
            End Get
            Set(ByVal value As Double)
                _obj.Desconto = value
            End Set
        End Property

        Public Property PercIncidenciaIVA() As Double
            Get
                Return _obj.PercIncidenciaIVA
            End Get
            Set(ByVal value As Double)
                _obj.PercIncidenciaIVA = value
            End Set
        End Property

        Public Property PercIvaDedutivel() As Double
            Get
                Return _obj.PercIvaDedutivel
            End Get
            Set(ByVal value As Double)
                _obj.PercIvaDedutivel = value
            End Set
        End Property

        Public Property SujeitoProRata() As Boolean
            Get
                Return _obj.SujeitoProRata
            End Get
            Set(ByVal value As Boolean)
                _obj.SujeitoProRata = value
            End Set
        End Property

        Public Property SujeitoDevolucao() As Boolean
            Get
                Return _obj.SujeitoDevolucao
            End Get
            Set(ByVal value As Boolean)
                _obj.SujeitoDevolucao = value
            End Set
        End Property

        Public Property SujeitoEcotaxa() As Boolean
            Get
                Return _obj.SujeitoEcotaxa
            End Get
            Set(ByVal value As Boolean)
                _obj.SujeitoEcotaxa = value
            End Set
        End Property

        Public Property SujeitoRetencao() As Boolean
            Get
                Return _obj.SujeitoRetencao
            End Get
            Set(ByVal value As Boolean)
                _obj.SujeitoRetencao = value
            End Set
        End Property

        Public Property TrataDimensao() As Boolean
            Get
                Return _obj.TrataDimensao
            End Get
            Set(ByVal value As Boolean)
                _obj.TrataDimensao = value
            End Set
        End Property

        Public Property TrataLotes() As Boolean
            Get
                Return _obj.TrataLotes
            End Get
            Set(ByVal value As Boolean)
                _obj.TrataLotes = value
            End Set
        End Property

        Public Property TrataNumerosSerie() As Boolean
            Get
                Return _obj.TrataNumerosSerie
            End Get
            Set(ByVal value As Boolean)
                _obj.TrataNumerosSerie = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the wrapped item itself; the prices are not on it.
        ''' </summary>
        Public Function getObj() As BasBEArtigo
            ' The item is returned by reference, so edits made through either this wrapper or the
            ' returned item are seen by both.
            Return _obj
        End Function

    End Class
End Namespace
