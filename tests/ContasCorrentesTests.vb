''' <summary>Jobs 23 to 25: current accounts, settlements and bank movements.</summary>
Public Class ContasCorrentesTests

    Private Shared Function Pendente(ByVal modulo As String, ByVal tipoDoc As String, ByVal tipoConta As String, ByVal valor As Double) As CctBE100.CctBEPendente
        ' ValorPendente equals ValorTotal, so each document starts fully open.
        Return New CctBE100.CctBEPendente With {.Modulo = modulo, .Tipodoc = tipoDoc, .Serie = "A", .TipoConta = tipoConta, .Entidade = "C1",
            .TipoEntidade = "C", .Moeda = "EUR", .DataDoc = #3/5/2024#, .ValorTotal = valor, .ValorPendente = valor}
    End Function

    Private Shared Function Linha(ByVal rubrica As String, ByVal codIva As String, ByVal incidencia As Double, Optional ByVal centro As String = Nothing) As MotorIIObj.Zalrodor.LinhaContasCorrentes
        Return New MotorIIObj.Zalrodor.LinhaContasCorrentes With {.Rubrica = rubrica, .CodIva = codIva, .Incidencia = incidencia, .CentroCusto = centro}
    End Function

    Private Shared Function Documento(ByVal entidade As String, ByVal tipoEntidade As String, ByVal ParamArray linhas As MotorIIObj.Zalrodor.LinhaContasCorrentes()) As MotorIIObj.Zalrodor.ContasCorrentes
        ' Each document is an NDB in series A, due one month after its date.
        Return New MotorIIObj.Zalrodor.ContasCorrentes With {.TipoDoc = "NDB", .Serie = "A", .Entidade = entidade, .TipoEntidade = tipoEntidade, .Moeda = "EUR",
            .DataDoc = #3/5/2024#, .DataVenc = #4/5/2024#, .DataIntroducao = #3/5/2024#, .Linhas = linhas}
    End Function

    <Fact>
    Public Sub Add_SavesPendingDocumentsNumberedBySeries_OnlyWithTheRightOnTheirType()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.ContasCorrentes)()
        ' The right is granted per pending document type, here NDB only.
        Dim p = Ambiente.Utilizador("ana", "Pendentes", "NDB", "Criar")
        svc.Add(Pendente("M", "NDB", "CCT", 100), p)
        svc.Add(Pendente("M", "NDB", "CCT", 60), p)
        ' Numbers run per series in order of saving: the 100 document is 1 and the 60 document is
        ' 2. The key is company "000", module, type, series and number.
        Assert.Equal(60, amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", 2).ValorTotal)
        Assert.Equal(100, amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", 1).ValorTotal)
        ' Another type, NCR, is refused for this user, and no document is created.
        Dim ex = Assert.Throws(Of Exception)(Sub() svc.Add(Pendente("M", "NCR", "CCT", 10), p))
        Assert.Contains("permissões", ex.Message)
        Assert.False(amb.Motor.PagamentosRecebimentos.Pendentes.Existe("000", "M", "NCR", "A", 1))
    End Sub

    <Fact>
    Public Sub GetAll_GetTotais_CheckNumDocExterno_ReadTheHistory()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.ContasCorrentes)()
        Ambiente.Executa("INSERT INTO Historico (Id, Modulo, TipoEntidade, Entidade, TipoDoc, Serie, NumDoc, DataDoc, ValorTotal) VALUES ('h1', 'M', 'C', 'C1', 'NDB', 'A', 17, @p0, 50), ('h2', 'M', 'C', 'C1', 'NDB', 'A', 18, @p1, 70)", #3/5/2024#, #1/9/2023#)
        ' The Visualizar right on Pendentes is enough for these reads.
        Dim p = Ambiente.Utilizador("ana", "Categorias de Informação", "Pendentes", "Visualizar")
        Dim todos = svc.GetAll("SELECT NumDoc FROM Historico ORDER BY NumDoc", p)
        Assert.Equal({17, 18}, todos.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
        ' The given SUM query totals the history: 50 + 70 = 120.
        Assert.Equal(120, CDbl(svc.GetTotais("SELECT SUM(ValorTotal) FROM Historico", p).Tables(0).Rows(0)(0)))

        ' True only when entity, external number, type and year all match history row h1 (17, NDB,
        ' 2024). Each of the next four calls changes one of them and gets False.
        Assert.True(svc.CheckNumDocExterno(p, "C1", "17", "NDB", 2024))
        Assert.False(svc.CheckNumDocExterno(p, "C1", "17", "NDB", 2023))
        Assert.False(svc.CheckNumDocExterno(p, "C1", "18", "NDB", 2024))
        Assert.False(svc.CheckNumDocExterno(p, "C1", "17", "NCR", 2024))
        Assert.False(svc.CheckNumDocExterno(p, "C2", "17", "NDB", 2024))
        Dim semDireito = Ambiente.Utilizador("rui")
        Assert.Throws(Of Exception)(Function() svc.GetAll("SELECT 1", semDireito))
        Assert.Throws(Of Exception)(Function() svc.CheckNumDocExterno(semDireito, "C1", "17", "NDB", 2024))
    End Sub

    <Fact>
    Public Sub Flag_GetTotais_GetAll_ClientSalesDocumentsBetweenTwoDates()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.ContasCorrentes.Flag)()
        Dim sql = "INSERT INTO Historico (Id, Modulo, TipoEntidade, Entidade, TipoDoc, Serie, NumDoc, DataDoc, ValorTotal, TotalIva) VALUES (@p0, @p1, @p2, @p3, @p4, 'A', @p5, @p6, @p7, @p8)"
        Ambiente.Executa(sql, "h1", "V", "C", "C1", "FA", 1, #3/1/2024#, 123, 23)
        Ambiente.Executa(sql, "h2", "V", "C", "C1", "FA", 2, #3/31/2024#, 246, 46)
        Ambiente.Executa(sql, "h3", "V", "C", "C2", "FA", 3, #3/10/2024#, 10, 0)
        Ambiente.Executa(sql, "h4", "V", "C", "C1", "FA", 4, #4/1/2024#, 500, 0)
        ' These rows test the filter: h4 is after the period, h5 is module M, and h6 is entity
        ' type F. None of them may be counted.
        Ambiente.Executa(sql, "h5", "M", "C", "C1", "NDB", 1, #3/10/2024#, 700, 0)
        Ambiente.Executa(sql, "h6", "V", "F", "C1", "FA", 5, #3/10/2024#, 900, 0)
        Ambiente.Executa("INSERT INTO Pendentes (IdHistorico, ValorPendente) VALUES ('h1', 40)")

        Dim totais = svc.GetTotais(Nothing, #3/1/2024#, #3/31/2024#, amb.Admin).Tables(0).Rows.Cast(Of DataRow).OrderBy(Function(r) CStr(r("Entidade"))).ToList()
        Assert.Equal({"C1", "C2"}, totais.Select(Function(r) CStr(r("Entidade"))))
        ' C1 totals its March sales invoices with both end dates included: 123 + 246 = 369.
        Assert.Equal(369, CDbl(totais(0)("ValorTotal")))
        ' The pending amount comes from the Pendentes row tied to h1. C2 has none, so its value is
        ' DBNull.
        Assert.Equal(40, CDbl(totais(0)("ValorPendente")))
        Assert.True(IsDBNull(totais(1)("ValorPendente")))
        Assert.Equal(1, svc.GetTotais("C2", #3/1/2024#, #3/31/2024#, amb.Admin).Tables(0).Rows.Count)

        Dim linhas = svc.GetAll("C1", #3/1/2024#, #3/31/2024#, Nothing, amb.Admin).Tables(0).Rows.Cast(Of DataRow).OrderBy(Function(r) CInt(r("NumDoc"))).ToList()
        Assert.Equal({1, 2}, linhas.Select(Function(r) CInt(r("NumDoc"))))
        ' ValorOrigem is the total without VAT: 123 - 23 = 100.
        Assert.Equal(100, CDbl(linhas(0)("ValorOrigem")))
        Assert.Equal(40, CDbl(linhas(0)("ValorPendente")))
        Assert.True(IsDBNull(linhas(1)("ValorPendente")))
        Assert.Throws(Of Exception)(Function() svc.GetAll("C1", #3/1/2024#, #3/31/2024#, Nothing, Ambiente.Utilizador("rui")))
    End Sub

    <Fact>
    Public Sub Zalrodor_Add_WithAllocationKeys_SplitsEachLinePerCostCentreTakingVatOut()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.ContasCorrentes.Zalrodor)()
        ' Only the current year's keys apply: E1 splits 60% to CC1 and 40% to CC2. Last year's CC3
        ' key is ignored.
        Ambiente.Executa("INSERT INTO Reparticoes (ChvRep, Ano, CentroCusto, Reparticao) VALUES ('E1', @p0, 'CC1', 60), ('E1', @p0, 'CC2', 40), ('E1', @p1, 'CC3', 100)", Date.Now.Year, Date.Now.Year - 1)
        Ambiente.Executa("INSERT INTO RubricasCCT (Rubrica, Iva, ContaCBL) VALUES ('R1', '23', '6221'), ('R1_6', '6', '6222'), ('RND', 'ND', '6223')")
        ' E1 is no other third party, so withholdings recorded for it are not worked out.
        amb.Motor.PagamentosRecebimentos.OutrasRetencoes.Actualiza(New BasBE100.BasBEOutraRetencao With {.TipoEntidade = "F", .Entidade = "E1", .TipoRendimento = "B", .Valor = 25, .TipoValor = 1})

        ' The first document gets number 1. Type F books to account type CCF.
        Assert.Equal(1, svc.Add(Documento("E1", "F", Linha("R1", "23", 200), Linha("R1", "6", 106)), amb.Admin, amb.Motor))
        Dim doc = amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", 1)
        Assert.Equal("CCF", doc.TipoConta)
        Assert.Equal("6222", doc.ContaCBL)
        Assert.Equal(0, doc.Retencoes.Count)
        Dim l = doc.Linhas.ToList()
        Assert.Equal({"CC1", "CC2", "CC1", "CC2"}, l.Select(Function(x) x.CBLContaLigacaoCentrosCusto))
        ' Each gross line is split by the key: 200 into 120/80 and 106 into 63.6/42.4.
        Assert.Equal({120.0, 80, 63.6, 42.4}, l.Select(Function(x) Math.Round(x.Total, 2)))
        ' VAT is taken out of each share. 120 / 1.23 = 97.56, leaving 22.44. 63.6 / 1.06 = 60,
        ' leaving 3.6.
        Assert.Equal({22.44, 14.96, 3.6, 2.4}, l.Select(Function(x) x.ValorIva))
        Assert.Equal({97.56, 65.04, 60.0, 40.0}, l.Select(Function(x) x.Incidencia))
        ' The code "6" is written as "06".
        Assert.Equal({"23", "23", "06", "06"}, l.Select(Function(x) x.CodIva))
        ' The 6% line takes the account of rubric R1_6 and that rubric's name as its description.
        Assert.Equal({"6221", "6221", "6222", "6222"}, l.Select(Function(x) x.CBLContaLigacaoGeral))
        Assert.Equal("R1_6", l(2).Descricao)

        Assert.Equal(2, svc.Add(Documento("E1", "F", Linha("RND", "23", 100)), amb.Admin, amb.Motor))
        l = amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", 2).Linhas.ToList()
        ' Rubric RND carries ND VAT, so the line becomes ND with no VAT: 100 splits into 60/40
        ' untouched.
        Assert.Equal({"ND", "ND"}, l.Select(Function(x) x.CodIva))
        Assert.Equal({60.0, 40.0}, l.Select(Function(x) x.Incidencia))
        Assert.Equal({0.0, 0.0}, l.Select(Function(x) x.ValorIva))

        ' Lines with the no-VAT code, under a no-VAT rubric or a rubric with VAT.
        Assert.Equal(3, svc.Add(Documento("E1", "F", Linha("RND", "ND", 100)), amb.Admin, amb.Motor))
        Assert.Equal(4, svc.Add(Documento("E1", "F", Linha("R1", "ND", 50)), amb.Admin, amb.Motor))
        l = {3, 4}.SelectMany(Function(n) amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", n).Linhas).ToList()
        Assert.Equal({"ND", "ND", "ND", "ND"}, l.Select(Function(x) x.CodIva))
        ' With the ND code, either rubric gives plain 60/40 and 30/20 splits with zero VAT.
        Assert.Equal({60.0, 40.0, 30.0, 20.0}, l.Select(Function(x) x.Incidencia))
        Assert.Equal({0.0, 0.0, 0.0, 0.0}, l.Select(Function(x) x.ValorIva))
    End Sub

    <Fact>
    Public Sub Zalrodor_Add_WithoutKeys_CopiesLinesAndWithholdsForAnOtherThirdParty()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.ContasCorrentes.Zalrodor)()
        Ambiente.Executa("INSERT INTO RubricasCCT (Rubrica, Iva, ContaCBL) VALUES ('R1', '23', '6221')")
        amb.Motor.Base.OutrosTerceiros.Actualiza(New BasBE100.BasBEOutroTerceiro With {.Terceiro = "T1", .EfectuaRetencao = True})
        amb.Motor.PagamentosRecebimentos.OutrasRetencoes.Actualiza(New BasBE100.BasBEOutraRetencao With {.TipoEntidade = "D", .Entidade = "T1", .TipoRendimento = "B", .Valor = 25, .TipoValor = 1})

        ' T1 has no key rows, so its lines are copied unsplit. Only the first line has a cost
        ' centre.
        Dim obj = Documento("T1", "D", Linha("R1", "23", 100, "CC9"), Linha("R1", "23", 50))
        ' The pro-rata rate set here must be saved as 0.
        obj.Linhas(0).getObj().TaxaProRata = 30
        Assert.Equal(1, svc.Add(obj, amb.Admin, amb.Motor))
        Dim doc = amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "NDB", "A", 1)
        Assert.Equal("CCT", doc.TipoConta)
        ' With no split, the total is the sum of the line bases: 100 + 50 = 150. Type D books to
        ' CCT.
        Assert.Equal(150, doc.ValorTotal)
        Assert.Equal({"CC9", Nothing}, doc.Linhas.Select(Function(x) x.CBLContaLigacaoCentrosCusto))
        Assert.Equal({100.0, 50.0}, doc.Linhas.Select(Function(x) x.Incidencia))
        Assert.Equal({0.0, 0.0}, doc.Linhas.Select(Function(x) x.TaxaProRata))
        ' T1 is marked to withhold, so its 25 withholding applies: 25% of 150 = 37.5.
        Assert.Equal(37.5, doc.Retencoes.Single().Valor)
        Assert.Equal(#4/5/2024#, doc.DataVenc)
    End Sub

    Private Shared Function LinhaLiq(ByVal modulo As String, ByVal tipoDoc As String, ByVal valorRec As Double, Optional ByVal desconto As Double = 0) As CctBE100.CctBELinhaLiq
        ' Every line settles document 1 of series A in the given module and type.
        Return New CctBE100.CctBELinhaLiq With {.ModuloOrig = modulo, .TipoDocOrig = tipoDoc, .SerieOrig = "A", .NumDocOrig = "1", .ValorRec = valorRec, .ValorDesconto = desconto}
    End Function

    Private Shared Function Liquidacao(ByVal ParamArray linhas As CctBE100.CctBELinhaLiq()) As CctBE100.CctBEDocumentoLiq
        Dim liq As New CctBE100.CctBEDocumentoLiq With {.Tipodoc = "RE", .Serie = "A", .Entidade = "C1", .TipoEntidade = "C", .DataDoc = #3/20/2024#}
        For Each l In linhas
            liq.LinhasLiquidacao.Insere(l)
        Next
        Return liq
    End Function

    <Fact>
    Public Sub DocumentosLiq_Add_SettlesPendingDocumentsSignedByModuleAndSalesType_ThenReadsItBack()
        Dim amb As New Ambiente
        Dim cct = amb.Servico(Of MotorIIServ.ContasCorrentes)()
        Dim svc = amb.Servico(Of MotorIIServ.DocumentosLiq)()
        ' FA is a receivable (R) and NC a payable (P); the sign of each settlement line depends on
        ' this.
        amb.Motor.Vendas.TabVendas.Actualiza(New VndBE100.VndBETabVenda With {.Documento = "FA", .PagarReceber = "R"})
        amb.Motor.Vendas.TabVendas.Actualiza(New VndBE100.VndBETabVenda With {.Documento = "NC", .PagarReceber = "P"})
        Dim tab As New CctBE100.CctBETabCCorrente With {.Documento = "RE"}
        ' The account state per account type: CCT lines become PAG and CCC lines become REC.
        tab.ContasEstado.Insere(New CctBE100.CctBEContaEstadoCCT With {.TipoConta = "CCT", .Estado = "PAG"})
        tab.ContasEstado.Insere(New CctBE100.CctBEContaEstadoCCT With {.TipoConta = "CCC", .Estado = "REC"})
        amb.Motor.PagamentosRecebimentos.TabCCorrentes.Actualiza(tab)
        cct.Add(Pendente("M", "NDB", "CCT", 100), amb.Admin)
        cct.Add(Pendente("V", "FA", "CCC", 200), amb.Admin)
        cct.Add(Pendente("V", "NC", "CCC", 20), amb.Admin)
        Dim p = Ambiente.Utilizador("ana", "Documentos de Conta Corrente", "RE", "---")

        Assert.Equal(1, svc.ProximoNumero("RE", "A"))
        ' Settles 30 of the NDB, 50 of the FA with a discount of 5, and all 20 of the NC.
        svc.Add(Liquidacao(LinhaLiq("M", "NDB", 30), LinhaLiq("V", "FA", 50, 5), LinhaLiq("V", "NC", 20)), p)
        Assert.True(svc.Existe("RE", "A", "1"))
        ' Each saved settlement takes the next number in its series.
        Assert.Equal(2, svc.ProximoNumero("RE", "A"))

        Dim liq = svc.GetOne("RE", "A", "1", p)
        Assert.Equal("ana", liq.Utilizador)
        ' The document total sums the signed lines: -30 + 45 - 20 = -5. The FA line counts 50 - 5
        ' = 45.
        Assert.Equal(-30 + 45 - 20, liq.ValorRec)
        Assert.Equal(5, liq.ValorDesconto)
        Dim l = liq.LinhasLiquidacao.ToList()
        ' The NDB from module M and the payable NC come out negative; the receivable FA stays
        ' positive.
        Assert.Equal({-100.0, 200, -20}, l.Select(Function(x) x.ValorOrig))
        Assert.Equal({-30.0, 45, -20}, l.Select(Function(x) x.ValorRec))
        ' What remains open: -100 + 30 = -70; 200 - 45 - 5 = 150; the NC is fully settled at 0.
        Assert.Equal({-70.0, 150, 0}, l.Select(Function(x) x.ValorPend))
        Assert.Equal({"PAG", "REC", "REC"}, l.Select(Function(x) x.Estado))
        ' Each line refers to the history id of the pending document it settles.
        Assert.Equal(amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "V", "FA", "A", 1).IDHistorico, l(1).IDHistorico)
        Assert.False(String.IsNullOrEmpty(l(0).IDHistorico))
        Assert.Throws(Of Exception)(Function() svc.GetOne("RE", "A", "1", Ambiente.Utilizador("rui")))
    End Sub

    <Fact>
    Public Sub DocumentosLiq_Add_RefusesNoEntityTypeALineWithoutModuleAndAMissingPendingDocument()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.DocumentosLiq)()
        amb.Servico(Of MotorIIServ.ContasCorrentes)().Add(Pendente("M", "NDB", "CCT", 100), amb.Admin)

        Dim semTipo = Liquidacao(LinhaLiq("M", "NDB", 30))
        semTipo.TipoEntidade = Nothing
        ' Each rejection names its cause: a missing entity type, a line without ModuloOrig, a
        ' pending document that does not exist, or a missing right.
        Assert.Contains("Tipo de Entidade", Assert.Throws(Of Exception)(Sub() svc.Add(semTipo, amb.Admin)).Message)
        Assert.Contains("ModuloOrig", Assert.Throws(Of Exception)(Sub() svc.Add(Liquidacao(LinhaLiq(Nothing, "NDB", 30)), amb.Admin)).Message)
        Assert.Contains("Não existe o pendente", Assert.Throws(Of Exception)(Sub() svc.Add(Liquidacao(LinhaLiq("M", "NCR", 30)), amb.Admin)).Message)
        Assert.Contains("permissões", Assert.Throws(Of Exception)(Sub() svc.Add(Liquidacao(LinhaLiq("M", "NDB", 30)), Ambiente.Utilizador("rui"))).Message)
        ' None of the failed attempts may save a settlement.
        Assert.False(svc.Existe("RE", "A", "1"))
    End Sub

    <Fact>
    Public Sub MovimentosBancarios_EllarixAdd_SavesTheMovementWithTheUser()
        Dim amb As New Ambiente
        Dim svc = amb.Servico(Of MotorIIServ.MovimentosBancarios.Ellarix)()
        svc.Add(New MotorIIObj.Ellarix.MovimentoBancario With {.ContaBancaria = "CGD", .Movimento = "DEP", .Numero = "7", .Valor = 80}, Ambiente.Utilizador("ana", "Categorias de Informação", "MovimentosBancarios", "Criar"))
        Dim mov = amb.Motor.Tesouraria.MovimentoBancario.Edita("CGD", "DEP", "7")
        ' The movement records the calling user's name.
        Assert.Equal("ana", mov.Utilizador)
        Assert.Equal(80, mov.Valor)
        Assert.Throws(Of Exception)(Sub() svc.Add(New MotorIIObj.Ellarix.MovimentoBancario With {.ContaBancaria = "CGD", .Movimento = "DEP", .Numero = "8", .Valor = 5}, Ambiente.Utilizador("rui")))
        ' A refused Add leaves no movement behind.
        Assert.False(amb.Motor.Tesouraria.MovimentoBancario.Existe("CGD", "DEP", "8"))
    End Sub

End Class
