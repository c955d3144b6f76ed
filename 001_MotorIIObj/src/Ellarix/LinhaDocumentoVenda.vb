' Extends the base sales line with pass-through properties on the inherited _obj and with
' NumSerie, which converts between a string array and the line's NumerosSerie collection. Reading
' copies the numbers out, and writing appends new entries.
Namespace Ellarix

    ''' <summary>
    ''' Ellarix sales line. It adds the VAT regime, net price, totals and serial numbers to the base
    ''' line.
    ''' </summary>
    Public Class LinhaDocumentoVenda
        Inherits _LinhaDocumentoVenda

        <Decoration("Selectable")>
        Public Property RegimeIva As String
            Get
                Return _obj.RegimeIva
            End Get
            Set(value As String)
                _obj.RegimeIva = value
            End Set
        End Property

        <Decoration("Selectable")>
        Public Property PrecoLiquido As Double
            Get
                Return _obj.PrecoLiquido
            End Get
            Set(value As Double)
                _obj.PrecoLiquido = value
            End Set
        End Property

        <Decoration("Selectable")>
        Public Property TotalIliquido As Double
            Get
                Return _obj.TotalIliquido
            End Get
            Set(value As Double)
                _obj.TotalIliquido = value
            End Set
        End Property

        <Decoration("Selectable")>
        Public Property TotalIva As Double
            Get
                Return _obj.TotalIva
            End Get
            Set(value As Double)
                _obj.TotalIva = value
            End Set
        End Property

        Public Property NumSerie As String()
            Get
                ' NumerosSerie is indexed from 1 and the array from 0. With NumItens = 3 the array
                ' gets indices 0 to 2 and item i lands at i - 1; with NumItens = 0 the upper bound
                ' is -1, so an empty array is returned.
                Dim ret(_obj.NumerosSerie.NumItens - 1) As String
                For i = 1 To _obj.NumerosSerie.NumItens
                    ret(i - 1) = _obj.NumerosSerie.GetEdita(i).NumeroSerie
                Next
                Return ret
            End Get
            Set(value As String())
                ' Nothing leaves the collection untouched. Otherwise each string is appended with
                ' Modulo "V" and nothing is cleared first, so setting the property twice keeps
                ' both sets.
                If value Is Nothing Then Exit Property
                For i = 0 To value.Length - 1
                    Dim ns As New BasBE100.BasBENumeroSerie
                    ns.NumeroSerie = value(i)
                    ns.Modulo = "V"
                    _obj.NumerosSerie.Insere(ns)
                Next
            End Set
        End Property

    End Class
End Namespace
