Imports MotorIIServ

''' <summary>Jobs 2 to 5: reference tables, item look-ups, document types and series, integration reads.</summary>
Public Class LookupsTests

    ''' <summary>The values of one column, in the order read.</summary>
    Private Shared Function Col(ByVal ds As DataSet, ByVal coluna As String) As String()
        ' Reads only the first table and turns each value to text with ToString, so booleans come
        ' back as True or False and numbers as digits. DataTable column lookup falls back to a
        ' case-insensitive match, which is why conta and Conta both work.
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(coluna).ToString()).ToArray()
    End Function

    ''' <summary>Two rows, codes A1 and B2, described "desc A1" and "desc B2".</summary>
    Private Shared Sub DuasLinhas(ByVal tabela As String, ByVal chave As String, ByVal descricao As String)
        ' Table and column names go into the SQL text through String.Format, and every caller
        ' passes fixed names.
        Ambiente.Executa(String.Format("INSERT INTO {0} ({1}, {2}) VALUES ('A1', 'desc A1'), ('B2', 'desc B2')", tabela, chave, descricao))
    End Sub

    <Fact>
    Public Sub ReferenceTables_GetAllReadsEveryRow_GetOneTheRowAsked()
        Dim amb As New Ambiente
        ' Each entry is "table keyColumn", split on the space below.
        For Each t In {"Bancos Banco", "Categorias Categoria", "CondPag CondPag", "Departamentos Departamento",
                       "Instrumentos Instrumento", "Iva Iva", "LocaisOperacao Local", "Nacionalidades Nacionalidade",
                       "SegSocial SegSocial", "Situacoes Situacao", "TiposRendimento TipoRendimento", "Faltas Falta",
                       "HorasExtras HorasExtra", "TipoTerceiros TipoTerceiro", "TDU_UnidadesExploracao CDU_UE"}
            Dim n = t.Split(" "c)
            ' Tables whose name starts with TDU keep their description in CDU_Descricao; all
            ' others use Descricao.
            DuasLinhas(n(0), n(1), If(n(0).StartsWith("TDU"), "CDU_Descricao", "Descricao"))
        Next
        ' Seccoes stores its description in Nome, so it is seeded outside the loop.
        DuasLinhas("Seccoes", "Seccao", "Nome")
        Dim p = amb.Admin
        ' Each pair is a service's full read and the key column to check in it. Some keys differ
        ' from the table name, such as Falta for Faltas and HorasExtra for HorasExtras.
        Dim todos As (DataSet, String)() = {
            (amb.Servico(Of Bancos).GetAll(p), "Banco"), (amb.Servico(Of Categorias).GetAll(p), "Categoria"),
            (amb.Servico(Of CondPagamentos).GetAll(p), "CondPag"), (amb.Servico(Of Departamentos).GetAll(p), "Departamento"),
            (amb.Servico(Of Instrumentos).GetAll(p), "Instrumento"), (amb.Servico(Of Ivas).GetAll(p), "Iva"),
            (amb.Servico(Of LocaisOperacao).GetAll(p), "Local"), (amb.Servico(Of Nacionalidades).GetAll(p), "Nacionalidade"),
            (amb.Servico(Of Seccoes).GetAll(p), "Seccao"), (amb.Servico(Of SegSocial).GetAll(p), "SegSocial"),
            (amb.Servico(Of Situacoes).GetAll(p), "Situacao"), (amb.Servico(Of TiposRendimento).GetAll(p), "TipoRendimento"),
            (amb.Servico(Of TiposFaltas).GetAll(p), "Falta"), (amb.Servico(Of TiposHoraExtra).GetAll(p), "HorasExtra"),
            (amb.Servico(Of TipoTerceiros).GetAll(p), "TipoTerceiro"), (amb.Servico(Of UnidadesExploracao).GetAll(p), "CDU_UE")}
        For Each r In todos
            ' Sorted because only the set of codes is checked, not the row order.
            Assert.Equal({"A1", "B2"}, Col(r.Item1, r.Item2).OrderBy(Function(x) x))
        Next
        ' GetOne on the same services must return only the row whose key is B2.
        Dim uns As (DataSet, String)() = {
            (amb.Servico(Of Categorias).GetOne("B2", p), "Categoria"), (amb.Servico(Of CondPagamentos).GetOne("B2", p), "CondPag"),
            (amb.Servico(Of Departamentos).GetOne("B2", p), "Departamento"), (amb.Servico(Of Ivas).GetOne("B2", p), "Iva"),
            (amb.Servico(Of LocaisOperacao).GetOne("B2", p), "Local"), (amb.Servico(Of TiposFaltas).GetOne("B2", p), "Falta"),
            (amb.Servico(Of TiposHoraExtra).GetOne("B2", p), "HorasExtra"), (amb.Servico(Of TipoTerceiros).GetOne("B2", p), "TipoTerceiro"),
            (amb.Servico(Of UnidadesExploracao).GetOne("B2", p), "CDU_UE")}
        For Each r In uns
            Assert.Equal({"B2"}, Col(r.Item1, r.Item2))
        Next
        ' CondPagamentos also returns that row's description column.
        Assert.Equal({"desc B2"}, Col(amb.Servico(Of CondPagamentos).GetOne("B2", p), "Descricao"))
        ' A key containing an apostrophe gives an empty result instead of an error, so the quote
        ' is taken as part of the value.
        Assert.Empty(Col(amb.Servico(Of Categorias).GetOne("X'9", p), "Categoria"))
    End Sub

    <Fact>
    Public Sub BankLookups_FilterByKindReceiptAndBank_AndFindTheRegionsDefaultAccount()
        Dim amb As New Ambiente
        ' Three bank document types: TRF is C with ModoRec 1, CHQ is C with ModoRec 0, and DEP is
        ' D with ModoRec 1.
        Ambiente.Executa("INSERT INTO DocumentosBancos (Movim, Descricao, TipoMV, ModoRec) VALUES ('TRF', 'Transf.', 'C', 1), ('CHQ', 'Cheque', 'C', 0), ('DEP', 'Depósito', 'D', 1)")
        Ambiente.Executa("INSERT INTO ContasBancarias (Conta, Banco, DescBanco, NIB, CDU_UE, CDU_Default) VALUES ('C1', 'BPI', 'BPI', '1', 'NORTE', 0), ('C2', 'BPI', 'BPI', '2', 'NORTE', 1), ('C3', 'CGD', 'CGD', '3', 'SUL', 1)")
        Dim p = amb.Admin
        Dim doc = amb.Servico(Of DocumentosBancos).getOne("CHQ", p)
        Assert.Equal({"C"}, Col(doc, "TipoMV"))
        Assert.Equal({"Cheque"}, Col(doc, "Descricao"))
        ' The Ellarix read keeps only TRF, the one row that is both C and ModoRec 1.
        Assert.Equal({"TRF"}, Col(New DocumentosBancos.Ellarix().GetAll(p), "Movim"))
        ' ModosPag keeps the rows with ModoRec 1 whatever their TipoMV, so TRF and DEP.
        Assert.Equal({"TRF", "DEP"}, Col(amb.Servico(Of ModosPag).GetAll(p), "Movim"))

        Dim contas = amb.Servico(Of ContasBancarias)
        ' An empty bank filter reads every account.
        Assert.Equal({"C1", "C2", "C3"}, Col(contas.GetAll("", p), "conta"))
        Dim bpi = contas.GetAll("BPI", p)
        Assert.Equal({"C1", "C2"}, Col(bpi, "conta"))
        ' The region comes back as UnidadeExploracao and the flag as Default, which Col reads as
        ' False and True.
        Assert.Equal({"NORTE", "NORTE"}, Col(bpi, "UnidadeExploracao"))
        Assert.Equal({"False", "True"}, Col(bpi, "Default"))
        ' In NORTE, C1 has flag 0 and C2 has flag 1, so C2 is the default account.
        Assert.Equal("C2", amb.Servico(Of ContasBancarias.Ellarix).GetContaDefault("NORTE", p))
    End Sub

    <Fact>
    Public Sub GetContaDefault_RegionWithoutDefaultAccount_ThrowsItsOwnMessage()
        Dim amb As New Ambiente
        ' NORTE has only an account with flag 0. SUL's default account C3 must not be picked for
        ' it.
        Ambiente.Executa("INSERT INTO ContasBancarias (Conta, CDU_UE, CDU_Default) VALUES ('C1', 'NORTE', 0), ('C3', 'SUL', 1)")
        Dim ex = Assert.Throws(Of Exception)(Function() amb.Servico(Of ContasBancarias.Ellarix).GetContaDefault("NORTE", amb.Admin))
        Assert.Equal("A região NORTE não tem conta bancária default definida!", ex.Message)
    End Sub

    <Fact>
    Public Sub ItemLookups_ReadFamiliesBrandsModelsAndItemTypes()
        Dim amb As New Ambiente
        DuasLinhas("Familias", "Familia", "Descricao")
        DuasLinhas("Marcas", "Marca", "Descricao")
        DuasLinhas("Modelos", "Modelo", "Descricao")
        DuasLinhas("TiposArtigo", "TipoArtigo", "Descricao")
        ' Two subfamilies under family A1, looked up below by family and subfamily together.
        Ambiente.Executa("INSERT INTO SubFamilias (Familia, SubFamilia, Descricao) VALUES ('A1', 'S1', 'sub 1'), ('A1', 'S2', 'sub 2')")
        Dim p = amb.Admin
        Dim fam = amb.Servico(Of FamiliasArtigos)
        Assert.Equal({"A1", "B2"}, Col(fam.GetAll(p), "Familia"))
        Assert.Equal({"desc B2"}, Col(fam.GetOne("B2", p), "Descricao"))
        ' GetOneObj returns a typed object instead of a DataSet, carrying the same code and
        ' description.
        Dim f = fam.GetOneObj("B2", p)
        Assert.Equal("B2", f.Familia)
        Assert.Equal("desc B2", f.Descricao)
        Dim sf = amb.Servico(Of SubFamiliasArtigos).GetOneObj("A1", "S2", p)
        Assert.Equal("S2", sf.SubFamilia)
        Assert.Equal("sub 2", sf.Descricao)
        Assert.Equal({"A1", "B2"}, Col(amb.Servico(Of ArtigosMarcas).GetAll(p), "Marca"))
        Assert.Equal({"desc A1", "desc B2"}, Col(amb.Servico(Of ArtigosModelos).GetAll(p), "Descricao"))
        Assert.Equal({"A1", "B2"}, Col(amb.Servico(Of TipoArtigos).GetAll(p), "TipoArtigo"))
        Assert.Equal({"desc A1"}, Col(amb.Servico(Of TipoArtigos).GetOne("A1", p), "Descricao"))
    End Sub

    <Fact>
    Public Sub GetOneObj_UnknownKey_ReturnsNothing()
        Dim amb As New Ambiente
        DuasLinhas("Familias", "Familia", "Descricao")
        Ambiente.Executa("INSERT INTO SubFamilias (Familia, SubFamilia, Descricao) VALUES ('A1', 'S1', 'sub 1')")
        ' An unknown family gives Nothing rather than an empty object.
        Assert.Null(amb.Servico(Of FamiliasArtigos).GetOneObj("Z9", amb.Admin))
        ' S1 exists but under A1, so asking for it under B2 finds nothing: both keys must match.
        Assert.Null(amb.Servico(Of SubFamiliasArtigos).GetOneObj("B2", "S1", amb.Admin))
    End Sub

    <Fact>
    Public Sub ContainsMatch_SubFamiliesAndPendingDocuments_MatchThePieceAnywhere()
        Dim amb As New Ambiente
        ' Family codes are XABY, AB and AC. The lower-case piece "ab" matches the first two, in
        ' the middle of XABY and as the whole of AB, while AC holds no such piece.
        Ambiente.Executa("INSERT INTO SubFamilias (Familia, SubFamilia, Descricao) VALUES ('XABY', 'S1', 'a'), ('AB', 'S2', 'b'), ('AC', 'S3', 'c')")
        Assert.Equal({"S1", "S2"}, Col(amb.Servico(Of SubFamiliasArtigos).GetAll("ab", amb.Admin), "SubFamilia"))
        ' Nothing as the piece applies no filter and reads all three rows.
        Assert.Equal(3, amb.Servico(Of SubFamiliasArtigos).GetAll(Nothing, amb.Admin).Tables(0).Rows.Count)
        ' Pending current-account types for SUL. P1 qualifies: it is for clients only, has credit
        ' limit 1, and lists SUL within NORTE;SUL. P2 is for CENTRO, P3 is also for suppliers, and
        ' P4 has credit limit 0, so each is left out.
        Ambiente.Executa("INSERT INTO DocumentosCCT (Documento, Clientes, Fornecedores, LimiteCredito, CDU_UEDCC) VALUES " &
                         "('P1', 1, 0, 1, 'NORTE;SUL'), ('P2', 1, 0, 1, 'CENTRO'), ('P3', 1, 1, 1, 'SUL'), ('P4', 1, 0, 0, 'SUL')")
        Assert.Equal({"P1"}, Col(amb.Servico(Of TipoDocumentosCCT).GetAllCCCPendentes("SUL", amb.Admin), "Documento"))
    End Sub

    <Fact>
    Public Sub DocumentTypes_ReadSalesPurchaseAndCurrentAccountTypes()
        Dim amb As New Ambiente
        ' Each type's default warehouse sits in CDU_ue_vnd_ar for sales and CDU_ue_cps_ar for
        ' purchases. Its region sits in CDU_UEDVnd or CDU_UEDCmp.
        Ambiente.Executa("INSERT INTO DocumentosVenda (Documento, Descricao, CDU_ue_vnd_ar, CDU_UEDVnd) VALUES ('FA', 'Fatura', 'A1', 'NORTE'), ('NC', 'Nota', 'A2', 'SUL')")
        Ambiente.Executa("INSERT INTO DocumentosCompra (Documento, Descricao, CDU_ue_cps_ar, CDU_UEDCmp) VALUES ('VFA', 'Fatura', 'A3', 'NORTE'), ('VNC', 'Nota', 'A4', 'SUL')")
        Ambiente.Executa("INSERT INTO DocumentosCCT (Documento, Descricao, TipoDocumento, Clientes, CDU_UEDCC) VALUES ('ADC', 'Adiant.', 3, 1, 'SUL'), ('REC', 'Recibo', 1, 1, 'SUL'), ('ADF', 'Adiant. forn.', 3, 0, 'SUL')")
        Dim p = amb.Admin
        Dim vnd = amb.Servico(Of TipoDocumentosVenda)
        Assert.Equal({"FA", "NC"}, Col(vnd.GetAll(p), "Documento"))
        ' An empty region reads every type, just as the overload without a region does.
        Assert.Equal({"FA", "NC"}, Col(vnd.GetAll("", p), "Documento"))
        ' Filtered to SUL, only NC remains, and its warehouse comes back as ArmazemDefault.
        Assert.Equal({"A2"}, Col(vnd.GetAll("SUL", p), "ArmazemDefault"))
        Assert.Equal({"Nota"}, Col(vnd.GetOne("NC", p), "Descricao"))
        Dim cmp = amb.Servico(Of TipoDocumentosCompra)
        Assert.Equal({"VFA", "VNC"}, Col(cmp.GetAll(p), "Documento"))
        Assert.Equal({"VFA", "VNC"}, Col(cmp.GetAll("", p), "Documento"))
        Assert.Equal({"A3"}, Col(cmp.GetAll("NORTE", p), "ArmazemDefault"))
        Assert.Equal({"Nota"}, Col(cmp.GetOne("VNC", p), "Descricao"))
        Dim cct = amb.Servico(Of TipoDocumentosCCT)
        ' The empty region reads all three current-account types.
        Assert.Equal({"ADC", "REC", "ADF"}, Col(cct.GetAll("", p), "documento"))
        ' For SUL only ADC remains, because REC has type 1 and ADF is not for clients.
        Assert.Equal({"ADC"}, Col(cct.GetAll("SUL", p), "documento"))
    End Sub

    <Fact>
    Public Sub TypesByNature_CreditReadsReceivable_AndTypeFReadsFour()
        Dim amb As New Ambiente
        ' FA is receivable, type 4, for clients. FP is payable. FO is receivable for other
        ' debtors. GR is receivable of type 3.
        Ambiente.Executa("INSERT INTO DocumentosVenda (Documento, PagarReceber, TipoDocumento, Clientes, OutrosDevedores) VALUES " &
                         "('FA', 'R', 4, 1, 0), ('FP', 'P', 4, 1, 0), ('FO', 'R', 4, 0, 1), ('GR', 'R', 3, 1, 0)")
        Ambiente.Executa("INSERT INTO DocumentosCCT (Documento, Natureza, TipoDocumento, SerieInactiva, Clientes, OutrosDevedores) VALUES " &
                         "('ND', 'D', 4, 0, 1, 0), ('NX', 'D', 4, 1, 1, 0), ('NC', 'C', 4, 0, 1, 0)")
        Dim p = amb.Admin
        Dim vnd = amb.Servico(Of TipoDocumentosVenda)
        ' Nature C picks receivable rows and D picks payable ones. F picks type 4, and the two
        ' flags choose clients or other debtors.
        Assert.Equal({"FA"}, Col(vnd.GetAll(p, "C", "F", True, False), "Documento"))
        Assert.Equal({"FP"}, Col(vnd.GetAll(p, "D", "F", True, False), "Documento"))
        ' A type given as the digit 4 reads the same rows as F, here restricted to other debtors,
        ' so FO.
        Assert.Equal({"FO"}, Col(vnd.GetAll(p, "C", "4", False, True), "Documento"))
        Assert.Equal({"GR"}, Col(vnd.GetAll(p, "C", "3", True, False), "Documento"))
        ' For current-account types, nature D matches Natureza directly. NX is left out for its
        ' inactive series and NC for its nature C.
        Assert.Equal({"ND"}, Col(amb.Servico(Of TipoDocumentosCCT).GetAll(p, "D", "F", True, False), "Documento"))
    End Sub

    <Fact>
    Public Sub SeriesOfCurrentAccountType_OnlyActive_InOrder()
        Dim amb As New Ambiente
        ' REC has active series C, A and B with orders 3, 2 and 1, plus an inactive X. ADC's
        ' series D belongs to another type.
        Ambiente.Executa("INSERT INTO SeriesCCT (TipoDoc, Serie, Descricao, SerieInactiva, Ordem) VALUES " &
                         "('REC', 'C', 'c', 0, 3), ('REC', 'A', 'a', 0, 2), ('REC', 'X', 'x', 1, 1), ('REC', 'B', 'b', 0, 1), ('ADC', 'D', 'd', 0, 0)")
        ' Only active REC series, sorted by Ordem: B (1), A (2), C (3).
        Assert.Equal({"B", "A", "C"}, Col(amb.Servico(Of TipoDocumentosCCT).GetAllSeriesTipoDocumentosCCT("REC", amb.Admin), "serie"))
    End Sub

    <Fact>
    Public Sub Series_ReadSalesPurchaseAndCurrentAccountSeries()
        Dim amb As New Ambiente
        Ambiente.Executa("INSERT INTO SeriesVendas (TipoDoc, Serie, Descricao, Numerador, DataInicial, SeriePorDefeito, SerieInactiva) VALUES " &
                         "('FA', '2013', 'a', 7, '2013-01-01 00:00:00', 1, 0), ('FA', '2012', 'b', 9, '2012-01-01 00:00:00', 0, 1), ('NC', '2013', 'c', 1, NULL, 1, 0)")
        Ambiente.Executa("INSERT INTO SeriesCompras (TipoDoc, Serie, Descricao, Numerador, Config) VALUES ('VFA', 'A', 'a', 3, '2'), ('VFA', 'B', 'b', 4, '1'), ('VNC', 'A', 'c', 5, '1')")
        Ambiente.Executa("INSERT INTO SeriesCCT (TipoDoc, Serie, Descricao, Numerador, Config) VALUES ('REC', 'A', 'a', 3, '2'), ('REC', 'B', 'b', 4, '1'), ('ADC', 'A', 'c', 5, '1')")
        Dim p = amb.Admin
        Dim sv = amb.Servico(Of SeriesVendas)
        ' GetOne reads every FA series, the inactive 2012 included, while GetAll below keeps only
        ' active ones.
        Assert.Equal({"2013", "2012"}, Col(sv.GetOne("FA", p), "Serie"))
        Dim activas = sv.GetAll("FA", p)
        Assert.Equal({"2013"}, Col(activas, "Serie"))
        ' The active series keeps its start date and its default flag.
        Assert.Equal(New Date(2013, 1, 1), CDate(activas.Tables(0).Rows(0)("DataInicial")))
        Assert.True(CBool(activas.Tables(0).Rows(0)("SeriePorDefeito")))
        ' GetNumViasDoc reads the row of one type and series, here the Numerador 9 of FA 2012,
        ' even though that series is inactive.
        Assert.Equal({"9"}, Col(sv.GetNumViasDoc("FA", "2012", p), "Numerador"))
        Dim sc = amb.Servico(Of SeriesCompras)
        Assert.Equal({"A", "B"}, Col(sc.GetOne("VFA", p), "Serie"))
        Assert.Equal({"VFA", "VFA"}, Col(sc.GetAll("VFA", p), "TipoDoc"))
        ' An empty type reads all three purchase series; the same holds for current-account series
        ' below.
        Assert.Equal(3, sc.GetAll("", p).Tables(0).Rows.Count)
        Assert.Equal({"2"}, Col(sc.GetNumViasDoc("VFA", "A", p), "Config"))
        Dim scc = amb.Servico(Of SeriesCCT)
        ' SeriesCCT.GetOne takes type and series together and returns one row.
        Assert.Equal({"1"}, Col(scc.GetOne("REC", "B", p), "config"))
        Assert.Equal({"a", "b"}, Col(scc.GetAll("REC", p), "Descricao"))
        Assert.Equal(3, scc.GetAll("", p).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SalesSeries_ActiveInactiveOrBoth_WithAndWithoutType()
        Dim amb As New Ambiente
        Ambiente.Executa("INSERT INTO SeriesVendas (TipoDoc, Serie, SerieInactiva) VALUES ('FA', 'A', 0), ('FA', 'X', 1), ('NC', 'B', 0), ('NC', 'Y', 1)")
        Dim sv = amb.Servico(Of SeriesVendas)
        ' Returns the sorted, comma-joined series names for a type and a pair of flags. The first
        ' flag asks for active series and the second for inactive ones.
        Dim s = Function(tipo As String, act As Boolean, inact As Boolean) String.Join(",", Col(sv.GetAll(tipo, act, inact, amb.Admin), "Serie").OrderBy(Function(x) x))
        Assert.Equal("A,X", s("FA", True, True))
        Assert.Equal("A", s("FA", True, False))
        Assert.Equal("X", s("FA", False, True))
        ' An empty type reads series of every type.
        Assert.Equal("A,B,X,Y", s("", True, True))
        Assert.Equal("A,B", s("", True, False))
        Assert.Equal("X,Y", s("", False, True))
    End Sub

    <Fact>
    Public Sub IntegrationReads_ReadTheCustomerViewsAndTheMapping()
        Dim amb As New Ambiente
        ' Each integration view gets documents 11 and 12.
        For Each t In {"V_7CloudVendas", "V_7CloudVendasArtigos", "V_CloudCustos", "V_CloudCustosArtigos"}
            Ambiente.Executa("INSERT INTO " & t & " (CloudDocOrigID) VALUES (11), (12)")
        Next
        Ambiente.Executa("INSERT INTO MapeamentoTransformacaoIntegracao (TipoDocOrigem, TipoDocDestino) VALUES ('ECL', 'FA'), ('GR', 'FA')")
        Dim p = amb.Admin
        Dim vnd = amb.Servico(Of DocVendasIntegracao)
        Assert.Equal({"11", "12"}, Col(vnd.GetAll(p), "CloudDocOrigID"))
        ' Given an ID, only that document is read.
        Assert.Equal({"12"}, Col(vnd.GetAll(12, p), "CloudDocOrigID"))
        Assert.Equal({"11", "12"}, Col(vnd.GetAllArtigos(p), "CloudDocOrigID"))
        ' The mapping table is read as stored, with origin types ECL and GR.
        Assert.Equal({"ECL", "GR"}, Col(vnd.GetAllTransformacoesDocs(p), "TipoDocOrigem"))
        Dim cst = amb.Servico(Of DocCustosIntegracao)
        Assert.Equal({"11", "12"}, Col(cst.GetAll(p), "CloudDocOrigID"))
        Assert.Equal({"11", "12"}, Col(cst.GetAllArtigos(p), "CloudDocOrigID"))
    End Sub

    <Fact>
    Public Sub Lookups_UserWithoutTheRight_IsRefused_UserWithIt_Reads()
        Dim amb As New Ambiente
        DuasLinhas("Bancos", "Banco", "Descricao")
        Ambiente.Executa("INSERT INTO SeriesVendas (TipoDoc, Serie, SerieInactiva) VALUES ('FA', 'A', 0), ('NC', 'B', 0)")
        ' ana may consult the Bancos category and view FA sales documents, and nothing else.
        Dim p = Ambiente.Utilizador("ana", "Categorias de Informação", "Bancos", "Consultar", "Documentos de Venda", "FA", "Visualizar")
        Assert.Equal(2, amb.Servico(Of Bancos).GetAll(p).Tables(0).Rows.Count)
        ' FA series are read but NC series are refused, since the right is held per document type.
        Assert.Equal({"A"}, Col(amb.Servico(Of SeriesVendas).GetAll("FA", p), "Serie"))
        Dim ex = Assert.Throws(Of Exception)(Function() amb.Servico(Of SeriesVendas).GetAll("NC", p))
        Assert.Contains("não possui permissões", ex.Message)
        ' Each of the other reads lacks a matching right and is refused.
        Assert.Throws(Of Exception)(Function() amb.Servico(Of Categorias).GetAll(p))
        Assert.Throws(Of Exception)(Function() amb.Servico(Of ContasBancarias).GetAll("", p))
        Assert.Throws(Of Exception)(Function() amb.Servico(Of TipoDocumentosCCT).GetAllCCCPendentes("SUL", p))
        Assert.Throws(Of Exception)(Function() amb.Servico(Of TipoDocumentosCCT).GetAllSeriesTipoDocumentosCCT("REC", p))
        Assert.Throws(Of Exception)(Function() amb.Servico(Of DocCustosIntegracao).GetAll(p))
        Assert.Throws(Of Exception)(Function() amb.Servico(Of DocCustosIntegracao).GetAllArtigos(p))
    End Sub

    <Fact>
    Public Sub Servicos_NoLongerUsed_AreFreed()
        ' Largado returns only a weak reference, so once it returns, nothing in this method holds
        ' the service.
        Dim servico = Largado()
        ' Collect, run finalizers, then collect again, so objects freed only after finalizing are
        ' also reclaimed before the check.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        ' Fails if anything still reaches the Bancos instance after its creator has returned.
        Assert.False(servico.IsAlive)
    End Sub

    ''' <summary>
    ''' NoInlining keeps the new service inside Largado's own frame, so the JIT cannot leave a
    ''' strong reference to it in the test method.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function Largado() As WeakReference
        Return New WeakReference(New Bancos)
    End Function

End Class
