Imports MotorIIServ
Imports MotorIIObj.Flag

''' <summary>Jobs 19 and 20: sales and purchase documents, saved in and read back from the engine.</summary>
Public Class DocumentosTests

    ''' <summary>
    ''' Exact message the services raise when the calling user lacks the right for the operation.
    ''' The refusal tests compare the whole text, so any change in its wording must be made here
    ''' too.
    ''' </summary>
    Private Const Recusado As String = "O utilizador autenticado não possui permissões para realizar a operação desejada!"

    ''' <summary>
    ''' Seeds what both builders below rely on: VAT codes 23 and 6 with matching rates, customer C1
    ''' whose payment condition is 2, and supplier F1. Conditions 1 (0 days) and 2 (30 days) are
    ''' written straight into CondPag. Each call works on a new Ambiente.
    ''' </summary>
    Private Shared Function Prepara() As Ambiente
        Dim amb As New Ambiente
        amb.Motor.Base.Iva.Actualiza(New BasBE100.BasBEIva With {.IVA = "23", .Taxa = 23})
        amb.Motor.Base.Iva.Actualiza(New BasBE100.BasBEIva With {.IVA = "6", .Taxa = 6})
        amb.Motor.Base.Clientes.Actualiza(New BasBE100.BasBECliente With {.Cliente = "C1", .Nome = "Cliente Um", .Morada = "Rua A", .Morada2 = "Piso 2", .NumContribuinte = "500000001", .CondPag = "2"})
        amb.Motor.Base.Fornecedores.Actualiza(New BasBE100.BasBEFornecedor With {.Fornecedor = "F1", .Nome = "Fornecedor Um", .Morada = "Rua F"})
        Ambiente.Executa("INSERT INTO CondPag (CondPag, Descricao, Dias) VALUES ('1', 'Pronto', 0), ('2', '30 dias', 30)")
        Return amb
    End Function

    ''' <summary>
    ''' Builds a sales invoice in series 2013 with two lines. The first is the given item at price
    ''' 10 with VAT 23. The second is item B, quantity 1, price 50, VAT 6, in warehouse A2. The
    ''' first line names no warehouse, yet a read-back expects A1 for it, so a warehouse is filled
    ''' in on save.
    ''' </summary>
    Friend Shared Function Venda(ByVal artigo As String, ByVal quantidade As Double) As DocumentoVenda
        Return New DocumentoVenda With {.Tipodoc = "FA", .Serie = "2013", .Data = #5/10/2013#, .CondPag = "1", .ModoPag = "NUM", .Entidade = "C1",
            .Linhas = {New LinhaDocumentoVenda With {.Artigo = artigo, .Descricao = "Artigo " & artigo, .CodIva = "23", .Quantidade = quantidade, .PrecUnit = 10},
                       New LinhaDocumentoVenda With {.Artigo = "B", .Descricao = "Outro", .CodIva = "6", .Quantidade = 1, .PrecUnit = 50, .Armazem = "A2"}}}
    End Function

    ''' <summary>
    ''' Builds a purchase invoice from F1 with one item line (quantity 2 at the given price) and a
    ''' second line carrying only a description. Passing a price of 0 is how the refusal test
    ''' triggers the unit-price check.
    ''' </summary>
    Friend Shared Function Compra(ByVal artigo As String, ByVal preco As Double) As DocumentoCompra
        Return New DocumentoCompra With {.Tipodoc = "VFA", .Serie = "2013", .DataDoc = #6/3/2013#, .CondPag = "2", .ModoPag = "TRF", .Entidade = "F1", .NumContribuinte = "500000002",
            .Linhas = {New LinhaDocumentoCompra With {.Artigo = artigo, .Descricao = "Artigo " & artigo, .CodIva = "23", .Quantidade = 2, .PrecUnit = preco},
                       New LinhaDocumentoCompra With {.Descricao = "Nota"}}}
    End Function

    <Fact>
    Public Sub DocumentoVendas_Add_FillsFromClientWithRateAndTotals_ThenGetOneExisteProximoNumDoc()
        Dim amb = Prepara()
        amb.Motor.Base.Moedas.Actualiza(New BasBE100.BasBEMoeda With {.Moeda = "USD", .Compra = 1, .Venda = 1})
        Dim s = amb.Servico(Of DocumentoVendas)()
        ' getObj turns the builder's document into the engine's own document object, so currency
        ' and rate can then be set on it directly.
        Dim doc = Venda("A", 3).getObj(amb.Motor)
        doc.Moeda = "USD"
        doc.Cambio = 1.25
        s.Add(doc, Nothing, amb.Admin)

        Dim lido = s.GetOne("FA", "2013", 1, amb.Admin)
        Assert.Equal("Cliente Um", lido.Nome)
        Assert.Equal("Piso 2", lido.Morada2Fac)
        Assert.Equal("1", lido.CondPag)
        Assert.Equal("adm", lido.Utilizador)
        Assert.Equal(#5/10/2013#, lido.DataDoc)
        ' The due date is 30 days after the document date (10 May + 30 = 9 June). That is the Dias
        ' of the customer's condition 2, even though the document itself keeps condition 1.
        Assert.Equal(#6/9/2013#, lido.DataVenc)
        Assert.Equal(1.25, lido.Cambio)
        ' Saving a document in USD at rate 1.25 also rewrites the currency's sale rate, which was
        ' 1 when registered above.
        Assert.Equal(1.25, amb.Motor.Base.Moedas.Edita("USD").Venda)
        ' 3 units × price 10 = 30 before VAT. The second line gives 1 × 50 × 6% = 3, compared to 6
        ' decimal places so floating-point rounding cannot fail it.
        Assert.Equal(30, lido.Linhas.GetEdita(1).TotalIliquido)
        Assert.Equal(3, lido.Linhas.GetEdita(2).TotalIva, 6)
        ' The first line is stored as not moving stock.
        Assert.Equal("N", lido.Linhas.GetEdita(1).MovStock)
        ' After one save only number 1 exists in FA 2013, so the next free number is 2.
        Assert.True(s.Existe("000", 1, "FA", "2013"))
        Assert.False(s.Existe("000", 2, "FA", "2013"))
        Assert.Equal(2, s.ProximoNumDoc("FA", "2013"))

        ' A document in another currency updates that currency's rate, not the dollar's.
        amb.Motor.Base.Moedas.Actualiza(New BasBE100.BasBEMoeda With {.Moeda = "GBP", .Compra = 1, .Venda = 1})
        Dim libras = Venda("A", 1).getObj(amb.Motor)
        libras.Moeda = "GBP"
        libras.Cambio = 0.85
        s.Add(libras, Nothing, amb.Admin)
        Assert.Equal(0.85, amb.Motor.Base.Moedas.Edita("GBP").Venda)
        Assert.Equal(1.25, amb.Motor.Base.Moedas.Edita("USD").Venda)
    End Sub

    <Fact>
    Public Sub DocumentoVendasFlag_AddArrNumbersEach_GetOneAndGetAllByClienteMapBack()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoVendas.Flag)()
        ' AddArr saves the documents in array order and returns the number each one got, 1 then 2.
        Assert.Equal({1, 2}, s.AddArr({Venda("A", 1), Venda("C", 4)}, amb.Admin))

        Dim d = s.GetOne("FA", "2013", 2, amb.Admin)
        Assert.Equal(2, d.NumDoc)
        Assert.Equal("C1", d.Entidade)
        Assert.Equal("Rua A", d.Morada)
        Assert.Equal(#5/10/2013#, d.Data)
        ' Lines come back in saved order. The first line, which named no warehouse, reads A1,
        ' while the second keeps A2.
        Assert.Equal({"C", "B"}, d.Linhas.Select(Function(l) l.Artigo))
        Assert.Equal({"A1", "A2"}, d.Linhas.Select(Function(l) l.Armazem))
        Assert.Equal(4, d.Linhas(0).Quantidade)

        ' Headers are written straight to CabecDoc: numbers 1 and 2 dated in 2013, then number 9
        ' dated in 2014. Number 9 lies outside the 2013 range asked below and must not be
        ' returned.
        For n = 1 To 2
            Ambiente.Executa("INSERT INTO CabecDoc (TipoDoc, Serie, NumDoc, TipoEntidade, Entidade, Data) VALUES ('FA', '2013', @p0, 'C', 'C1', @p1)", n, #5/10/2013#)
        Next
        Ambiente.Executa("INSERT INTO CabecDoc (TipoDoc, Serie, NumDoc, TipoEntidade, Entidade, Data) VALUES ('FA', '2013', 9, 'C', 'C1', @p0)", #1/10/2014#)
        Dim todos = s.GetAllByCliente("C1", "FA", #1/1/2013#, #12/31/2013#, amb.Admin)
        ' Sorted before comparing, because the query's row order is not part of what is checked.
        Assert.Equal({1, 2}, todos.Select(Function(x) x.NumDoc).OrderBy(Function(x) x))
        ' Document 1's first line is item A, as saved by AddArr above.
        Assert.Equal("A", todos.Single(Function(x) x.NumDoc = 1).Linhas(0).Artigo)
    End Sub

    <Fact>
    Public Sub DocumentoVendasFlag_RefusesNoLinesNoSeriesNoDateAndUsersWithoutRights()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoVendas.Flag)()
        Dim semLinhas = Venda("A", 1)
        semLinhas.Linhas = {}
        ' Each invalid document is refused with its own message rather than saved.
        Assert.Equal("O documento não possui linhas.", Assert.Throws(Of Exception)(Function() s.Add(semLinhas, amb.Admin)).Message)
        Dim semSerie = Venda("A", 1)
        semSerie.Serie = ""
        Assert.Equal("A série não está preenchida.", Assert.Throws(Of Exception)(Function() s.Add(semSerie, amb.Admin)).Message)
        ' A missing start date (Nothing) is refused for the period query.
        Assert.Equal("A dataInicial é obrigatória", Assert.Throws(Of Exception)(Function() s.GetAllByCliente("C1", "FA", Nothing, #12/31/2013#, amb.Admin)).Message)
        ' ana may only view FA sales documents, so adding one is refused.
        Dim ana = Ambiente.Utilizador("ana", "Documentos de Venda", "FA", "Visualizar")
        Assert.Equal(Recusado, Assert.Throws(Of Exception)(Function() s.Add(Venda("A", 1), ana)).Message)
        ' The next number is still 1, so none of the refused adds consumed a number.
        Assert.Equal(1, s.ProximoNumDoc("FA", "2013"))
    End Sub

    <Fact>
    Public Sub DocumentoCompras_Add_DefaultsDueDateFromConditionAndUser_ThenGetOne()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoCompras)()
        ' An engine document with no lines and no due date, entry date, currency or rate set. What
        ' GetOne reads back therefore shows the values filled in on save.
        Dim doc As New CmpBE100.CmpBEDocumentoCompra With {.Tipodoc = "VFA", .Serie = "2013", .Entidade = "F1", .CondPag = "2", .ModoPag = "TRF", .DataDoc = #6/3/2013#}
        s.Add(doc, Nothing, amb.Admin)

        Dim lido = s.GetOne("VFA", "2013", 1, amb.Admin)
        Assert.Equal("Fornecedor Um", lido.Nome)
        ' The due date of 3 July is 30 days after 3 June, from condition 2. The entry date
        ' defaults to the document date, the currency to EUR and the rate to 1.
        Assert.Equal(#7/3/2013#, lido.DataVenc)
        Assert.Equal(#6/3/2013#, lido.DataIntroducao)
        Assert.Equal("EUR", lido.Moeda)
        Assert.Equal("F", lido.TipoEntidade)
        Assert.Equal("adm", lido.Utilizador)
        Assert.Equal(1, lido.Cambio)
    End Sub

    <Fact>
    Public Sub DocumentoComprasFlag_AddArrTypesLinesAndVat_GetOneGetAllByFornecedorGetAll()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoCompras.Flag)()
        Assert.Equal({1, 2}, s.AddArr({Compra("A", 10), Compra("C", 20)}, amb.Admin))

        ' Read through the engine itself, to check how the lines were stored rather than how the
        ' service maps them.
        Dim erp = amb.Motor.Compras.Documentos.Edita("000", "VFA", "2013", 2)
        ' The item line is stored with type 10 and the description-only line with type 60.
        Assert.Equal({"10", "60"}, erp.Linhas.Select(Function(l) l.TipoLinha))
        ' The rate 23 comes from VAT code 23 registered in Prepara. The unit UN is filled in
        ' although the builder sets none.
        Assert.Equal(23, erp.Linhas.GetEdita(1).TaxaIva)
        Assert.Equal("UN", erp.Linhas.GetEdita(1).Unidade)
        Dim d = s.GetOne("VFA", "2013", 2, amb.Admin)
        Assert.Equal("C", d.Linhas(0).Artigo)
        Assert.Equal(20, d.Linhas(0).PrecUnit)
        Assert.Equal("Nota", d.Linhas(1).Descricao)
        Assert.Equal("Rua F", d.Morada)

        ' Headers are written straight to CabecCompras for F1 in 2013. Below, an unknown supplier
        ' F2 yields an empty result, and GetAll reads both numbers without any filter.
        For n = 1 To 2
            Ambiente.Executa("INSERT INTO CabecCompras (TipoDoc, Serie, NumDoc, Entidade, DataDoc) VALUES ('VFA', '2013', @p0, 'F1', @p1)", n, #6/3/2013#)
        Next
        Dim porForn = s.GetAllByFornecedor("F1", "VFA", #1/1/2013#, #12/31/2013#, amb.Admin)
        Assert.Equal({1, 2}, porForn.Select(Function(x) x.NumDoc).OrderBy(Function(x) x))
        Assert.Empty(s.GetAllByFornecedor("F2", "VFA", #1/1/2013#, #12/31/2013#, amb.Admin))
        Assert.Equal({1, 2}, s.GetAll(amb.Admin).Select(Function(x) x.NumDoc).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub DocumentoComprasFlag_RefusesNoLinesNoSeriesBadLinesAndUsersWithoutRights()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoCompras.Flag)()
        Dim semLinhas = Compra("A", 10)
        semLinhas.Linhas = {}
        Assert.Equal("O documento não possui linhas.", Assert.Throws(Of Exception)(Function() s.Add(semLinhas, amb.Admin)).Message)
        Dim semSerie = Compra("A", 10)
        ' The series here is Nothing rather than empty, and the purchase message is worded
        ' differently from the sales one.
        semSerie.Serie = Nothing
        Assert.Equal("A série não se encontra preenchida.", Assert.Throws(Of Exception)(Function() s.Add(semSerie, amb.Admin)).Message)
        ' A price of 0 counts as an empty unit price.
        Assert.Equal("O campo preço unitário não se encontra preenchido.", Assert.Throws(Of Exception)(Function() s.Add(Compra("A", 0), amb.Admin)).Message)
        Dim semIva = Compra("A", 10)
        semIva.Linhas(0).CodIva = ""
        ' An empty VAT code on an item line is refused.
        Assert.Equal("O campo CodIva é obrigatório", Assert.Throws(Of Exception)(Function() s.Add(semIva, amb.Admin)).Message)
        Dim ana = Ambiente.Utilizador("ana", "Documentos de Compra", "VFA", "Visualizar")
        Assert.Equal(Recusado, Assert.Throws(Of Exception)(Function() s.Add(Compra("A", 10), ana)).Message)
        ' None of the refused adds left a document at VFA 2013 number 1.
        Assert.Null(amb.Motor.Compras.Documentos.Edita("000", "VFA", "2013", 1))
    End Sub

End Class
