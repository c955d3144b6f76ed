Imports MotorIIServ
Imports MotorIIObj

''' <summary>Jobs 21, 22, 26 and 27: document PDFs and receipts, attachments, logs and file reads.</summary>
Public Class MapasTests

    ''' <summary>
    ''' Decodes the rendered bytes as UTF-8 so the tests can search the report output and file
    ''' contents as text.
    ''' </summary>
    Private Shared Function Texto(ByVal b As Byte()) As String
        Return Text.Encoding.UTF8.GetString(b)
    End Function

    ''' <summary>
    ''' Reads the DocImp flag of one document. The id column name comes from the table name without
    ''' "Status", so "CabecDocStatus" queries IdCabecDoc and "CabecComprasStatus" queries
    ''' IdCabecCompras. If no row matches, Rows(0) throws instead of returning False.
    ''' </summary>
    Private Shared Function Estado(ByVal tabela As String, ByVal id As String) As Boolean
        Dim ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GlobalConfig.GetConnectionString(Ambiente.Empresa), CommandType.Text,
            "SELECT DocImp FROM " & tabela & " WHERE Id" & tabela.Replace("Status", "") & " = @Id", New SqlClient.SqlParameter("@Id", id))
        Return CBool(ds.Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Gives each document test the same base data before documents are added: VAT codes 23 and 6,
    ''' client C1 and supplier F1, all written through the engine.
    ''' </summary>
    Private Shared Function Prepara() As Ambiente
        Dim amb As New Ambiente
        amb.Motor.Base.Iva.Actualiza(New BasBE100.BasBEIva With {.IVA = "23", .Taxa = 23})
        amb.Motor.Base.Iva.Actualiza(New BasBE100.BasBEIva With {.IVA = "6", .Taxa = 6})
        amb.Motor.Base.Clientes.Actualiza(New BasBE100.BasBECliente With {.Cliente = "C1", .Nome = "Cliente Um"})
        amb.Motor.Base.Fornecedores.Actualiza(New BasBE100.BasBEFornecedor With {.Fornecedor = "F1", .Nome = "Fornecedor Um"})
        Return amb
    End Function

    <Fact>
    Public Sub DocumentoVendas_GetDocPdf_ReturnsTheRenderedFileDeletesItAndMarksOnlyThatDocumentPrinted()
        ' Both documents get CabecDoc and status rows with DocImp 0, so the test can show that
        ' printing document 2 sets only its own flag.
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoVendas.Flag)()
        s.AddArr({DocumentosTests.Venda("A", 1), DocumentosTests.Venda("C", 2)}, amb.Admin)
        For n = 1 To 2
            Ambiente.Executa("INSERT INTO CabecDoc (Id, TipoDoc, Serie, NumDoc) VALUES (@p0, 'FA', '2013', @p1)", "id" & n, n)
            Ambiente.Executa("INSERT INTO CabecDocStatus (IdCabecDoc, DocImp) VALUES (@p0, 0)", "id" & n)
        Next
        IO.File.Delete("logs/motor.log")

        ' The Duplicado via comes out as "Via: 2", and the header shows type, series and number as
        ' "FA 2013/2".
        Dim pdf = Texto(s.GetDocPdf("FA", 2, "2013", Mapa.ViaDocumento.Duplicado, amb.Admin, False))
        Assert.Contains("FA 2013/2", pdf)
        Assert.Contains("Via: 2", pdf)
        ' The PDF is returned as bytes, and its file under pdf/ is gone once the call ends.
        Assert.False(IO.File.Exists("pdf/venda_FA_2013_2.pdf"))
        Assert.True(Estado("CabecDocStatus", "id2"))
        Assert.False(Estado("CabecDocStatus", "id1"))
        Assert.Contains("m.DocToPdfVendas", IO.File.ReadAllText("logs/motor.log"))
        Dim ana = Ambiente.Utilizador("ana")
        Assert.Throws(Of Exception)(Function() s.GetDocPdf("FA", 1, "2013", Mapa.ViaDocumento.Original, ana, False))
        Assert.False(Estado("CabecDocStatus", "id1"))
    End Sub

    <Fact>
    Public Sub DocumentoVendas_CreateDocPdf_RendersTheQuotasReportToThePathGiven()
        Dim amb = Prepara()
        ' Each argument becomes a named report parameter. Here 5 and 7 become NumDocInicial and
        ' NumDocFinal, "A" becomes Serie and "FT" becomes TipoDoc, while the first argument is not
        ' among the parameters checked.
        Dim pdf = Texto(amb.Servico(Of DocumentoVendas)().CreateDocPdf("C1", "FT", "A", 5, 7, "pdf/quotas.pdf", amb.Admin))
        Assert.Contains("Mapa: MQuotas", pdf)
        Assert.Contains("Formato: efPDF", pdf)
        Assert.Contains("Formula DadosEmpresa=", pdf)
        For Each parametro In {"NumDocInicial=5", "NumDocFinal=7", "Serie=A", "TipoDoc=FT"}
            Assert.Contains("Parametro " & parametro, pdf)
        Next
        ' As with GetDocPdf, the file at the given path does not remain after the bytes are
        ' returned.
        Assert.False(IO.File.Exists("pdf/quotas.pdf"))
    End Sub

    <Fact>
    Public Sub DocumentoCompras_GetDocPdf_UsesTheSeriesReportAndViaInEitherFormat_AndMarksOnlyThatDocument()
        Dim amb = Prepara()
        Dim s = amb.Servico(Of DocumentoCompras.Flag)()
        s.AddArr({DocumentosTests.Compra("A", 10), DocumentosTests.Compra("C", 20)}, amb.Admin)
        Ambiente.Executa("INSERT INTO SeriesCompras (TipoDoc, Serie, Config) VALUES ('VFA', '2013', 'GCPCMP01')")
        For n = 1 To 2
            Ambiente.Executa("INSERT INTO CabecCompras (Id, TipoDoc, Serie, NumDoc) VALUES (@p0, 'VFA', '2013', @p1)", "c" & n, n)
            Ambiente.Executa("INSERT INTO CabecComprasStatus (IdCabecCompras, DocImp) VALUES (@p0, 0)", "c" & n)
        Next
        Dim ficheiros = IO.Directory.GetFiles("pdf", "compra_*").Length

        Dim pdf = Texto(s.GetDocPdf("VFA", 1, "2013", Mapa.ViaDocumento.SegundaVia, amb.Admin, False))
        Assert.Contains("Mapa: GCPCMP01", pdf)
        Assert.Contains("Formato: efPDF", pdf)
        Assert.Contains("{CabecCompras.TipoDoc}='VFA' And {CabecCompras.NumDoc}=1", pdf)
        Assert.Contains("Formula NumVia='2ª Via'", pdf)
        Assert.True(Estado("CabecComprasStatus", "c1"))
        Assert.False(Estado("CabecComprasStatus", "c2"))
        ' The via can also be passed as text. Here "2" gives 'Duplicado', and the last argument
        ' True switches the format to efCrystal.
        Dim crystal = Texto(s.GetDocPdf("VFA", 2, "2013", "2", amb.Admin, True))
        Assert.Contains("Formato: efCrystal", crystal)
        Assert.Contains("Formula NumVia='Duplicado'", crystal)
        Assert.Equal(ficheiros, IO.Directory.GetFiles("pdf", "compra_*").Length)
    End Sub

    <Fact>
    Public Sub Mapas_DocToRecibo_RendersTheSettlementWithTheSeriesReport()
        Dim amb = Prepara()
        ' As with purchases, the receipt report name is looked up in its series table by type and
        ' series.
        Ambiente.Executa("INSERT INTO SeriesCCT (TipoDoc, Serie, Config) VALUES ('RE', '2013', 'GCPREC01')")
        Dim m = amb.Servico(Of Mapas)()
        ' Unlike GetDocPdf, the receipt stays at the given path so it can be read back. The number
        ' "7" is passed as text but appears unquoted in the selection formula.
        m.DocToRecibo("2013", "RE", "7", "pdf/recibo.pdf", Mapa.ViaDocumento.Original, amb.Admin)
        Dim recibo = IO.File.ReadAllText("pdf/recibo.pdf")
        Assert.Contains("Mapa: GCPREC01", recibo)
        Assert.Contains("{CabLiq.Serie}='2013' and {CabLiq.tipodoc}='RE' and {CabLiq.numdoc}=7", recibo)
        Assert.Contains("Formula NumVia='Original'", recibo)
    End Sub

    <Fact>
    Public Sub AddAnexo_RecordsTheFileAgainstTheDocument_AndRefusesNamesOutsideTheFolder()
        Dim amb = Prepara()
        Dim compras = amb.Servico(Of DocumentoCompras.Flag)()
        compras.Add(DocumentosTests.Compra("A", 10), amb.Admin)
        ' The pending record gives the current-account attachment its target, found later by
        ' module, type, series and number.
        amb.Motor.PagamentosRecebimentos.Pendentes.Actualiza(New CctBE100.CctBEPendente With {.Modulo = "M", .Tipodoc = "ND", .Serie = "2013", .Entidade = "C1"})
        IO.File.WriteAllText("anexos/fatura.txt", "fatura")
        IO.File.WriteAllText("anexos/nota.txt", "nota")
        ' The registry's count before the calls lets Skip(antes) isolate exactly the registrations
        ' made by this test.
        Dim antes = StdPlatBS100.StdBSAnexos.Registados.Count

        Assert.True(compras.AddAnexo(amb.Admin, New Anexo With {.FileName = "fatura.txt", .TipoDoc = "VFA", .Serie = "2013", .NumDoc = 1}))
        Dim cc = amb.Servico(Of ContasCorrentes.Flag)()
        Assert.True(cc.AddAnexo(amb.Admin, New Anexo With {.FileName = "nota.txt", .Modulo = "M", .TipoDoc = "ND", .Serie = "2013", .NumDoc = 1}))
        Dim novos = StdPlatBS100.StdBSAnexos.Registados.Skip(antes).ToList()
        Assert.Equal({"fatura.txt", "nota.txt"}, novos.Select(Function(a) a.Ficheiro))
        Assert.Equal(amb.Motor.Compras.Documentos.Edita("000", "VFA", "2013", 1).ID, novos(0).Chave)
        Assert.Equal(40, novos(0).Tabela)
        Assert.Equal(amb.Motor.PagamentosRecebimentos.Pendentes.Edita("000", "M", "ND", "2013", 1).IDHistorico, novos(1).Chave)
        Assert.Equal("nota", Texto(novos(1).Conteudo))

        Assert.Equal("O nome do ficheiro não é válido.", Assert.Throws(Of Exception)(Function() compras.AddAnexo(amb.Admin, New Anexo With {.FileName = "../App.config", .TipoDoc = "VFA", .Serie = "2013", .NumDoc = 1})).Message)
        Assert.Equal("Nome de ficheiro de anexo inválido!", Assert.Throws(Of Exception)(Function() cc.AddAnexo(amb.Admin, New Anexo With {.FileName = "../App.config", .Modulo = "M", .TipoDoc = "ND", .Serie = "2013", .NumDoc = 1})).Message)
        Dim rui = Ambiente.Utilizador("rui")
        Assert.Throws(Of Exception)(Function() compras.AddAnexo(rui, New Anexo With {.FileName = "nota.txt", .TipoDoc = "VFA", .Serie = "2013", .NumDoc = 1}))
        Assert.Throws(Of Exception)(Function() cc.AddAnexo(rui, New Anexo With {.FileName = "nota.txt", .Modulo = "M", .TipoDoc = "ND", .Serie = "2013", .NumDoc = 1}))
        ' Only the two valid calls registered anything; the refused names and the user without
        ' rights added nothing.
        Assert.Equal(antes + 2, StdPlatBS100.StdBSAnexos.Registados.Count)
    End Sub

    <Fact>
    Public Sub Logs_InsereLogAndInsereLog2_AppendDatedLines()
        ' The environment is built before the log is deleted, and both loggers then append to the
        ' same logs/motor.log.
        Dim amb As New Ambiente
        IO.File.Delete("logs/motor.log")
        Call New Logs().InsereLog("primeira")
        Logs.InsereLog2("segunda")
        Dim linhas = IO.File.ReadAllLines("logs/motor.log")
        Assert.Equal(2, linhas.Length)
        ' Each line is a timestamp such as 2024-05-06_14:30:00, then two spaces, a dash, two
        ' spaces and the message.
        Assert.Matches("^\d{4}-\d{2}-\d{2}_\d{2}:\d{2}:\d{2}  -  primeira$", linhas(0))
        Assert.EndsWith("  -  segunda", linhas(1))
    End Sub

    <Fact>
    Public Sub GetFile_ReadVirtualFile_ReadsTheFileInTheFolder_NothingWhenMissing()
        Dim amb As New Ambiente
        IO.File.WriteAllBytes("pdf/lido.bin", {1, 2, 3})
        Dim g As New GetFile
        ' The folder and file name are combined to read the bytes, and a missing file yields
        ' Nothing rather than an exception.
        Assert.Equal(New Byte() {1, 2, 3}, g.ReadVirtualFile("pdf", "lido.bin"))
        Assert.Null(g.ReadVirtualFile("pdf", "falta.bin"))
    End Sub

End Class
