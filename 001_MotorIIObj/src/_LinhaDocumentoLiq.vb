''' <summary>
''' Wraps a CctBE100.CctBELinhaLiq. The originating document's number, series, type and date, plus
''' the received and discount amounts, pass straight through. ModuloOrig translates between
''' EnumModulo and the one-letter code the wrapped object stores. getObj fills defaults for the
''' origin module, branch and original-currency amount before returning the line.
''' </summary>
Public Class _LinhaDocumentoLiq
    Protected _obj As CctBE100.CctBELinhaLiq

    Public Sub New()
        Me._obj = New CctBE100.CctBELinhaLiq
    End Sub

    Public Property NumDocOrig() As String
        Get
            Return Me._obj.NumDocOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.NumDocOrig = Value
        End Set
    End Property

    Public Property SerieOrig() As String
        Get
            Return Me._obj.SerieOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.SerieOrig = Value
        End Set
    End Property

    Public Property TipoDocOrig() As String
        Get
            Return Me._obj.TipoDocOrig
        End Get
        Set(ByVal Value As String)
            Me._obj.TipoDocOrig = Value
        End Set
    End Property


    Public Property ValorRec() As Double
        Get
            Return Me._obj.ValorRec
        End Get
        Set(ByVal Value As Double)
            Me._obj.ValorRec = Value
        End Set
    End Property

    Public Property DataDoc() As Datetime
        Get
            Return Me._obj.DataDoc
        End Get
        Set(ByVal Value As Datetime)
            Me._obj.DataDoc = Value
        End Set
    End Property

    Public Property ValorDesconto() As Double
        Get
            Return Me._obj.ValorDesconto
        End Get
        Set(ByVal Value As Double)
            Me._obj.ValorDesconto = Value
        End Set
    End Property

    Public Enum EnumModulo
        ContasCorrentes = 1
        Vendas = 2
        Compras = 3
        Tesouraria = 4
    End Enum

    Public Property ModuloOrig() As EnumModulo
        Get
            ' Maps C, V, R and M back to Compras, Vendas, Tesouraria and ContasCorrentes. Any
            ' other code, including Nothing, matches no case, and the getter returns the enum's
            ' default 0, which is not a member.
            Select Case Me._obj.ModuloOrig
                Case "C"
                    Return EnumModulo.Compras
                Case "V"
                    Return EnumModulo.Vendas
                Case "R"
                    Return EnumModulo.Tesouraria
                Case "M"
                    Return EnumModulo.ContasCorrentes
            End Select
        End Get

        Set(ByVal Value As EnumModulo)
            ' The setter is the inverse of the getter; a value outside the four members leaves the
            ' stored code unchanged.
            Select Case Value
                Case EnumModulo.Compras
                    Me._obj.ModuloOrig = "C"
                Case EnumModulo.Vendas
                    Me._obj.ModuloOrig = "V"
                Case EnumModulo.Tesouraria
                    Me._obj.ModuloOrig = "R"
                Case EnumModulo.ContasCorrentes
                    Me._obj.ModuloOrig = "M"
            End Select
        End Set

    End Property

    Function getObj() As CctBE100.CctBELinhaLiq
        ' Defaults the origin module to "V", which reads back as Vendas, when none was set.
        If Me._obj.ModuloOrig Is Nothing Then
            Me._obj.ModuloOrig = "V"
        End If
        ' Defaults the origin branch to "000" when none was set.
        If Me._obj.FilialOrig Is Nothing Then
            Me._obj.FilialOrig = "000"
        End If
        ' With no original-currency amount it copies ValorRec: ValorRec 150 and ValorRecMoedaOrig
        ' 0 leave both at 150. These defaults are written into the wrapped line itself, so after
        ' this call ModuloOrig reads Vendas rather than 0.
        If Me._obj.ValorRecMoedaOrig = 0 Then
            Me._obj.ValorRecMoedaOrig = Me._obj.ValorRec
        End If

        Return Me._obj

    End Function


End Class
