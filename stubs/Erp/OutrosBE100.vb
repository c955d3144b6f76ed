' Stand-in for the ERP's accounting, treasury, human-resources and inventory entity classes
' (CblBE100, TesBE100, RhpBE100, InvBE100): plain property holders with the members the project
' calls. The ERP itself cannot be had here; this is not it.

Namespace CblBE100

    Public Class CblBECentroCusto
        Public Property Ano As Integer
        Public Property Centro As String
        Public Property Descricao As String
        Public Property TipoConta As String
    End Class

    Public Class CblBETipoRendimento
        Public Property TipoRendimento As String
        Public Property TipoEntidadeRec As String
        Public Property TipoEntidadePag As String
        Public Property EntidadeRec As String
        Public Property EntidadePag As String
        Public Property PendenteAGerarPag As String
        Public Property PendenteAGerarRec As String
    End Class

    ''' <summary>A fiscal year open in the accounting.</summary>
    Public Class CblBEExercicio
        Public Property Ano As Integer
    End Class

End Namespace

Namespace TesBE100

    Public Class TesBEMovimentoBancario
        Public Property Movimento As String
        Public Property Numero As String
        Public Property Conta As String
        Public Property Rubrica As String
        Public Property SerieOriginal As String
        Public Property BalcaoCheque As String
        Public Property Observacoes As String
        Public Property TipoEntidade As String
        Public Property Entidade As String
        Public Property TipoDocOriginal As String
        Public Property Utilizador As String
        Public Property DataMov As Date
        Public Property Valor As Double
        Public Property NumDocOriginal As Integer
    End Class

End Namespace

Namespace RhpBE100

    Public Class RhpBEDistrito
        Public Property Distrito As String
        Public Property Descricao As String
    End Class

    Public Class RhpBEDistritoConcelho
        Public Property Concelho As String
        Public Property Descricao As String
        Public Property Distrito As String
    End Class

    Public Class RhpBEDistritoConcFreguesia
        Public Property Freguesia As String
        Public Property Descricao As String
        Public Property Distrito As String
        Public Property Concelho As String
    End Class

End Namespace

Namespace InvBE100

    Public Class InvBEArtigoArmazem
        Public Property Artigo As String
        Public Property Armazem As String
    End Class

End Namespace
