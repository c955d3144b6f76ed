Imports MotorIIObj

''' <summary>The rules that MotorIIObj's wrappers enforce and the services rest on.</summary>
Public Class ObjectosTests

    <Fact>
    Public Sub Cliente_RejectsEmptyCodeAndName_WritesMarketAsNumberText_MapsPessoaSingular()
        Dim c As New Flag.Cliente
        Assert.Equal("Código cliente inválido", Assert.Throws(Of Exception)(Sub() c.Cliente = "").Message)
        Assert.Equal("Nome do cliente inválido", Assert.Throws(Of Exception)(Sub() c.Nome = Nothing).Message)
        Assert.Equal("Nome do cliente inválido", Assert.Throws(Of Exception)(Sub() c.Nome = "").Message)
        c.TipoMercado = _Cliente.enumTipoMercado.Externo
        ' Market type is kept on the engine object as number text. Externo is written as "2", and
        ' reading "1" gives Intracomunitario.
        Assert.Equal("2", c.getObj().TipoMercado)
        c.getObj().TipoMercado = "1"
        Assert.Equal(_Cliente.enumTipoMercado.Intracomunitario, c.TipoMercado)
        c.PessoaSingular = _Cliente.EnumPessoaSingular.pessoaSingular
        Assert.True(c.getObj().PessoaSingular)
        c.getObj().PessoaSingular = False
        Assert.Equal(_Cliente.EnumPessoaSingular.PessoaColectiva, c.PessoaSingular)
        c.EmailFaturacao = "f@x.pt"
        ' The billing e-mail is kept in the engine object's user field CDU_EmailFaturacao, not in
        ' a regular property.
        Assert.Equal("f@x.pt", CStr(c.getObj().CamposUtil("CDU_EmailFaturacao").Valor))
    End Sub

    <Fact>
    Public Sub DecorationTexts_ReadBackThroughTheAttribute()
        Dim textos = GetType(OutrosTerceiros).GetProperties().
            SelectMany(Function(pi) pi.GetCustomAttributes(GetType(DecorationAttribute), False).Cast(Of DecorationAttribute)()).
            Select(Function(a) a.Description).ToList()
        Assert.Contains("Local as Localidade", textos)
        Assert.Contains("NumContrib as NumContribuinte", textos)
        ' OutrosTerceiros has 12 decorated properties, and their descriptions use "column as
        ' alias" when the column name differs.
        Assert.Equal(12, textos.Count)
        ' Each column of a purchase document comes back under its property's name.
        For Each pi In GetType(MotorIIObj.Flag.DocumentoCompra).GetProperties()
            For Each a In pi.GetCustomAttributes(GetType(DecorationAttribute), False).Cast(Of DecorationAttribute)()
                ' Only the last word of each description is compared, ignoring case, so the alias
                ' after "as" must match the property name.
                Assert.Equal(pi.Name, a.Description.Split(" "c).Last(), StringComparer.OrdinalIgnoreCase)
            Next
        Next
    End Sub

    <Fact>
    Public Sub RequiredTextSetters_RefuseNullOrEmptyAndKeepThePreviousValue()
        Dim f As New Flag.Fornecedor
        f.Nome = "Fornecedor A"
        Assert.Throws(Of Exception)(Sub() f.Nome = "")
        ' A refused value leaves the previous one in place.
        Assert.Equal("Fornecedor A", f.Nome)
        Assert.Equal("Local Operação Inválido", Assert.Throws(Of Exception)(Sub() f.LocalOperacao = Nothing).Message)
        ' ContaCBL stores an empty string as Nothing rather than refusing it.
        f.ContaCBL = ""
        Assert.Null(f.ContaCBL)

        Dim t As New OutrosTerceiros
        Assert.Throws(Of Exception)(Sub() t.Terceiro = "")
        Assert.Throws(Of Exception)(Sub() t.Nome = Nothing)

        Dim e As New EntidadesAssociadas
        Assert.Throws(Of Exception)(Sub() e.TipoEntidade = "")
        Assert.Throws(Of Exception)(Sub() e.Entidade = Nothing)
        Assert.Throws(Of Exception)(Sub() e.TipoEntidadeAssociada = "")
        Assert.Throws(Of Exception)(Sub() e.EntidadeAssociada = "")

        Dim i As New Iva
        ' The codes 98 and 99 are refused, while an ordinary code such as 23 is kept.
        Assert.Throws(Of Exception)(Sub() i.IVA = "98")
        Assert.Throws(Of Exception)(Sub() i.IVA = "99")
        i.IVA = "23"
        Assert.Equal("23", i.IVA)
    End Sub

    <Fact>
    Public Sub LinhaDocumentoLiq_MapsModulesToLetters_AndGetObjFillsDefaults()
        Dim l As New Ellarix.LinhaDocumentoLiq
        For Each m In {_LinhaDocumentoLiq.EnumModulo.Compras, _LinhaDocumentoLiq.EnumModulo.Vendas, _LinhaDocumentoLiq.EnumModulo.Tesouraria, _LinhaDocumentoLiq.EnumModulo.ContasCorrentes}
            l.ModuloOrig = m
            Assert.Equal(m, l.ModuloOrig)
        Next
        ' The last module set was ContasCorrentes, which the engine object holds as "M".
        Assert.Equal("M", l.getObj().ModuloOrig)

        Dim nova As New Ellarix.LinhaDocumentoLiq With {.ValorRec = 150}
        Dim obj = nova.getObj()
        Assert.Equal("V", obj.ModuloOrig)
        ' A new line's engine object defaults the module to "V" and the branch to "000", and
        ' copies ValorRec into ValorRecMoedaOrig.
        Assert.Equal("000", obj.FilialOrig)
        Assert.Equal(150, obj.ValorRecMoedaOrig)
        nova.ValorRec = 200
        ' After the first getObj, a later ValorRec change does not reach the engine object, which
        ' still holds 150.
        Assert.Equal(150, nova.getObj().ValorRecMoedaOrig)
    End Sub

    <Fact>
    Public Sub BuiltEngineObjects_ConvertYearAndValueType()
        Dim cc As New Zalrodor.CentroCusto With {.Ano = "2024", .Centro = "C1", .Descricao = "Centro"}
        Assert.Equal(2024, cc.getObj750().Ano)
        cc.Ano = "x"
        ' The year is converted only when the engine object is built, so "x" fails there with an
        ' InvalidCastException or a derived type.
        Assert.ThrowsAny(Of InvalidCastException)(Function() cc.getObj750())

        Dim r As New Zalrodor.OutraRetencao With {.Valor = "12.5", .TipoValor = True}
        ' The boolean TipoValor becomes 1 for True and 0 for False.
        Assert.Equal(1, r.getObj750().TipoValor)
        r.TipoValor = False
        Assert.Equal(0, r.getObj750().TipoValor)
    End Sub

    <Fact>
    Public Sub DatesReadBack_WithoutTheirTimeOfDay()
        Dim cc As New Zalrodor.ContasCorrentes With {.DataIntroducao = New Date(2024, 5, 6, 14, 30, 0)}
        Assert.Equal(New Date(2024, 5, 6), cc.DataIntroducao)
        Dim dv As New Flag.DocumentoVenda With {.Data = New Date(2024, 5, 6, 14, 30, 0)}
        Assert.Equal(New Date(2024, 5, 6), dv.Data)
        Assert.Equal(New Date(2024, 5, 6, 14, 30, 0), dv.getObj().DataDoc)
    End Sub

    <Fact>
    Public Sub SalesLineSerialNumbers_AppendAndReadBackInOrder()
        Dim l As New Ellarix.LinhaDocumentoVenda
        Assert.Empty(l.NumSerie)
        l.NumSerie = {"S1", "S2"}
        ' Each assignment appends to the serial numbers already held, so two assignments give S1,
        ' S2, S3 in order.
        l.NumSerie = {"S3"}
        Assert.Equal({"S1", "S2", "S3"}, l.NumSerie)
        ' The serial number entries are created with module "V".
        Assert.Equal("V", l._GetObj().NumerosSerie.GetEdita(1).Modulo)
    End Sub

End Class
