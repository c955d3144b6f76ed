Imports MotorIIServ

''' <summary>Jobs 12 to 18: currencies, countries, districts, sales representatives, cost centres, other withholdings, ledger accounts.</summary>
Public Class MestresTests

    Private Shared Function Linhas(ds As DataSet) As String()
        ' Each row becomes its values joined by "/", so a row "02","Beja","06","Moura" with two
        ' null columns gives "02/Beja/06/Moura//". The lines are sorted, so the query's row order
        ' never affects an assertion.
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("/", r.ItemArray.Select(Function(v) v.ToString()))).OrderBy(Function(x) x).ToArray()
    End Function

    Private Shared Function Colunas(ds As DataSet) As String()
        ' Column names are kept in query order, so these assertions also check the order of the
        ' columns in the SELECT.
        Return ds.Tables(0).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
    End Function

    <Fact>
    Public Sub Moedas_AddEditThroughTheEngine_ReadsUseTheDecoratedColumns()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Moedas)()
        s.Add(New MotorIIObj.Moeda With {.Moeda = "EUR", .Descricao = "Euro", .Simbolo = "E"}, amb.Admin)
        s.Add(New MotorIIObj.Moeda With {.Moeda = "USD", .Descricao = "Dólar", .Simbolo = "$"}, amb.Admin)
        s.Edit(New MotorIIObj.Moeda With {.Moeda = "EUR", .Descricao = "Euro europeu", .Simbolo = "€"}, amb.Admin)
        Dim eur = amb.Motor.Base.Moedas.Edita("EUR")
        Assert.Equal({"Euro europeu", "€"}, {eur.Descricao, eur.Simbolo})
        Assert.Equal("Dólar", amb.Motor.Base.Moedas.Edita("USD").Descricao)
        Assert.Equal("A moeda não existe", Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.Moeda With {.Moeda = "GBP"}, amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Moeda With {.Moeda = "GBP"}, Ambiente.Utilizador("ana")))
        Assert.False(amb.Motor.Base.Moedas.Existe("GBP"))

        ' The reads are checked against rows inserted straight into the Moedas table, so they do
        ' not depend on the engine writes made above.
        Ambiente.Executa("INSERT INTO Moedas (Moeda, Descricao, Simbolo) VALUES ('EUR', 'Euro', '€'), ('USD', 'Dólar', '$')")
        Assert.Equal({"Moeda", "Descricao", "Simbolo"}, Colunas(s.GetAll(amb.Admin)))
        Assert.Equal({"EUR/Euro/€", "USD/Dólar/$"}, Linhas(s.GetAll(amb.Admin)))
        Assert.Equal({"USD/Dólar/$"}, Linhas(s.GetOne("USD", amb.Admin)))
    End Sub

    <Fact>
    Public Sub Paises_AddOverwritesDeleteRemoves_RequiredFields_Reads()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Paises)()
        s.Add(New MotorIIObj.Pais With {.Pais = "PT", .Descricao = "Portugal"}, amb.Admin)
        s.Add(New MotorIIObj.Pais With {.Pais = "ES", .Descricao = "Espanha"}, amb.Admin)
        ' Adding an existing code does not fail; it overwrites the description.
        s.Add(New MotorIIObj.Pais With {.Pais = "PT", .Descricao = "República Portuguesa"}, amb.Admin)
        Assert.Equal("República Portuguesa", amb.Motor.Base.Paises.Edita("PT").Descricao)
        s.Delete("ES", amb.Admin)
        Assert.False(amb.Motor.Base.Paises.Existe("ES"))
        Assert.Equal("O campo Pais não está preenchido", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Pais With {.Descricao = "X"}, amb.Admin)).Message)
        Assert.Equal("A Descrição não está preenchida", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Pais With {.Pais = "FR"}, amb.Admin)).Message)
        Assert.Equal("O campo Pais não está preenchido", Assert.Throws(Of Exception)(Sub() s.Delete("", amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() s.Delete("PT", Ambiente.Utilizador("ana")))
        Assert.True(amb.Motor.Base.Paises.Existe("PT"))

        Ambiente.Executa("INSERT INTO Paises (Pais, Descricao) VALUES ('PT', 'Portugal'), ('ES', 'Espanha')")
        ' The description column is read back under the alias PaisDescricao.
        Assert.Equal({"Pais", "PaisDescricao"}, Colunas(s.GetAll(amb.Admin)))
        Assert.Equal({"ES/Espanha", "PT/Portugal"}, Linhas(s.GetAll(amb.Admin)))
        Assert.Equal({"ES/Espanha"}, Linhas(s.GetOne("ES", amb.Admin)))
        ' The Visualizar right on the Paises category alone is enough for both GetAll and GetOne.
        Dim leitor = Ambiente.Utilizador("eva", "Categorias de Informação", "Paises", "Visualizar")
        Assert.Equal(2, s.GetAll(leitor).Tables(0).Rows.Count)
        Assert.Equal({"PT/Portugal"}, Linhas(s.GetOne("PT", leitor)))
    End Sub

    <Fact>
    Public Sub Distritos_ConcelhosFreguesias_AddOverwritesAndDeleteThroughRecursosHumanos()
        Dim amb As New Ambiente
        Dim rh = amb.Motor.RecursosHumanos
        Dim d = amb.Servico(Of Distritos)()
        Dim c = amb.Servico(Of DistritosConcelho)()
        Dim f = amb.Servico(Of DistritosConcFreguesia)()
        d.Add(New MotorIIObj.Distrito With {.Distrito = "01", .Descricao = "Aveiro"}, amb.Admin)
        ' A second Add with the same keys overwrites at each level: district, council and parish.
        d.Add(New MotorIIObj.Distrito With {.Distrito = "01", .Descricao = "Aveiro (distrito)"}, amb.Admin)
        d.Add(New MotorIIObj.Distrito With {.Distrito = "02", .Descricao = "Beja"}, amb.Admin)
        c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "01", .Concelho = "05", .Descricao = "Aveiro"}, amb.Admin)
        c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "02", .Concelho = "05", .Descricao = "Beja"}, amb.Admin)
        c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "01", .Concelho = "05", .Descricao = "Aveiro (concelho)"}, amb.Admin)
        f.Add(New MotorIIObj.DistritoConcFreguesia With {.Distrito = "01", .Concelho = "05", .Freguesia = "03", .Descricao = "Glória"}, amb.Admin)
        f.Add(New MotorIIObj.DistritoConcFreguesia With {.Distrito = "02", .Concelho = "05", .Freguesia = "03", .Descricao = "Salvador"}, amb.Admin)
        f.Add(New MotorIIObj.DistritoConcFreguesia With {.Distrito = "01", .Concelho = "05", .Freguesia = "03", .Descricao = "Glória e Vera Cruz"}, amb.Admin)

        Assert.Equal("Aveiro (distrito)", rh.Distritos.Edita("01").Descricao)
        Assert.Equal({"Aveiro (concelho)", "Beja"}, {rh.DistritoConcelhos.Edita("05", "01").Descricao, rh.DistritoConcelhos.Edita("05", "02").Descricao})
        Assert.Equal({"Glória e Vera Cruz", "Salvador"}, {rh.DistritoConcFreguesias.Edita("03", "05", "01").Descricao, rh.DistritoConcFreguesias.Edita("03", "05", "02").Descricao})

        d.Delete("02", amb.Admin)
        c.Delete("02", "05", amb.Admin)
        f.Delete("02", "05", "03", amb.Admin)
        Assert.False(rh.Distritos.Existe("02") OrElse rh.DistritoConcelhos.Existe("05", "02") OrElse rh.DistritoConcFreguesias.Existe("03", "05", "02"))

        ' A council is created under the council's own right, not the district's.
        c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "01", .Concelho = "06", .Descricao = "Ílhavo"}, Ambiente.Utilizador("ana", "Categorias de Informação", "DistritoConcelho", "Criar"))
        Assert.True(rh.DistritoConcelhos.Existe("06", "01"))
        ' The Criar right on Distritos does not cover councils, so this Add is refused and council
        ' 07 is not created.
        Assert.Throws(Of Exception)(Sub() c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "01", .Concelho = "07", .Descricao = "Ovar"}, Ambiente.Utilizador("rui", "Categorias de Informação", "Distritos", "Criar")))
        Assert.False(rh.DistritoConcelhos.Existe("07", "01"))
        Assert.True(rh.Distritos.Existe("01") AndAlso rh.DistritoConcelhos.Existe("05", "01") AndAlso rh.DistritoConcFreguesias.Existe("03", "05", "01"))

        Assert.Equal("A Descrição não está preenchida", Assert.Throws(Of Exception)(Sub() d.Add(New MotorIIObj.Distrito With {.Distrito = "03"}, amb.Admin)).Message)
        Assert.Equal("O campo Concelho não está preenchido", Assert.Throws(Of Exception)(Sub() c.Add(New MotorIIObj.DistritoConcelho With {.Distrito = "01", .Descricao = "X"}, amb.Admin)).Message)
        ' An empty parish code is refused on Delete as well as on Add.
        Assert.Equal("A Freguesia não está preenchida", Assert.Throws(Of Exception)(Sub() f.Delete("01", "05", "", amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() f.Add(New MotorIIObj.DistritoConcFreguesia With {.Distrito = "01", .Concelho = "05", .Freguesia = "04", .Descricao = "X"}, Ambiente.Utilizador("ana")))
        Assert.False(rh.DistritoConcFreguesias.Existe("04", "05", "01"))
    End Sub

    <Fact>
    Public Sub Distritos_ReadsJoinConcelhosAndFreguesiasWithDistritos()
        Dim amb As New Ambiente
        Ambiente.Executa("INSERT INTO Distritos (Distrito, Descricao) VALUES ('01', 'Aveiro'), ('02', 'Beja')")
        Ambiente.Executa("INSERT INTO Concelhos (Distrito, Concelho, Descricao) VALUES ('01', '05', 'Aveiro'), ('02', '05', 'Beja'), ('02', '06', 'Moura')")
        Ambiente.Executa("INSERT INTO Freguesias (Distrito, Concelho, Freguesia, Descricao) VALUES ('01', '05', '03', 'Glória'), ('02', '05', '03', 'Salvador')")
        Dim d = amb.Servico(Of Distritos)()
        Dim c = amb.Servico(Of DistritosConcelho)()
        Dim f = amb.Servico(Of DistritosConcFreguesia)()

        Assert.Equal({"01/Aveiro", "02/Beja"}, Linhas(d.GetAll(amb.Admin)))
        Assert.Equal({"02/Beja"}, Linhas(d.GetOne("02", amb.Admin)))
        ' The council rows carry the district code and description ahead of the council's own,
        ' taken from the join with Distritos.
        Assert.Equal({"01/Aveiro/05/Aveiro", "02/Beja/05/Beja", "02/Beja/06/Moura"}, Linhas(c.GetAll(amb.Admin)))
        Assert.Equal({"02/Beja/06/Moura"}, Linhas(c.GetOne("02", "06", amb.Admin)))
        ' Parishes are read from the councils outward, so Moura with no parish still appears, its
        ' two parish fields empty ("02/Beja/06/Moura//").
        Assert.Equal({"01/Aveiro/05/Aveiro/03/Glória", "02/Beja/05/Beja/03/Salvador", "02/Beja/06/Moura//"}, Linhas(f.GetAll(amb.Admin)))
        Assert.Equal({"02/Beja/05/Beja/03/Salvador"}, Linhas(f.GetOne("02", "05", "03", amb.Admin)))
        ' A key with no parish gives an empty table, not an exception.
        Assert.Empty(Linhas(f.GetOne("02", "06", "03", amb.Admin)))
        ' Reading councils without rights throws rather than returning an empty table.
        Assert.Throws(Of Exception)(Function() c.GetAll(Ambiente.Utilizador("ana")))
    End Sub

    <Fact>
    Public Sub Vendedores_AddEditThroughTheEngine_ReadsFromTheUserTable()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Vendedores)()
        s.Add(New MotorIIObj.Vendedor With {.Vendedor = "V1", .Nome = "Ana", .Morada = "Rua 1", .Email = "ana@x.pt"}, amb.Admin)
        s.Add(New MotorIIObj.Vendedor With {.Vendedor = "V2", .Nome = "Rui"}, amb.Admin)
        s.Edit(New MotorIIObj.Vendedor With {.Vendedor = "V1", .Nome = "Ana Sousa", .Telemovel = "91"}, amb.Admin)
        Dim v1 = amb.Motor.Vendas.Vendedores.Edita("V1")
        Assert.Equal({"Ana Sousa", "91"}, {v1.Nome, v1.Telemovel})
        Assert.Null(v1.Morada)
        Assert.Equal("Rui", amb.Motor.Vendas.Vendedores.Edita("V2").Nome)
        Assert.Equal("O Vendedor não existe", Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.Vendedor With {.Vendedor = "V9", .Nome = "X"}, amb.Admin)).Message)
        Assert.Equal("O nome do Vendedor é obrigatório", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Vendedor With {.Vendedor = "V3"}, amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Vendedor With {.Vendedor = "V3", .Nome = "X"}, Ambiente.Utilizador("ana")))
        Assert.False(amb.Motor.Vendas.Vendedores.Existe("V3"))

        Ambiente.Executa("INSERT INTO TDU_Vendedores (Vendedor, CDU_Utilizador) VALUES ('V1', 'ana'), ('V2', 'rui')")
        Assert.Equal({"ana", "rui"}, Linhas(s.GetAll(amb.Admin)))
        Assert.Equal({"Vendedor"}, Colunas(s.GetOne("V2", amb.Admin)))
        Assert.Equal({"rui"}, Linhas(s.GetOne("V2", amb.Admin)))
    End Sub

    <Fact>
    Public Sub CentrosCusto_AddWithoutAYearWritesEveryYearAfter2011()
        Dim amb As New Ambiente
        Dim cbl = amb.Motor.Contabilidade
        ' Exercises 2010 to 2014 exist, and C1 already exists in 2013 with account type R.
        For ano = 2010 To 2014
            cbl.ExerciciosCBL.Actualiza(New CblBE100.CblBEExercicio With {.Ano = ano})
        Next
        cbl.CentrosCusto.Actualiza(New CblBE100.CblBECentroCusto With {.Ano = 2013, .Centro = "C1", .Descricao = "Antigo", .TipoConta = "R"})
        Dim s = amb.Servico(Of CentrosCusto.Zalrodor)()
        s.Add(New MotorIIObj.Zalrodor.CentroCusto With {.Centro = "C1", .Descricao = "Obras"}, amb.Admin)
        s.Add(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2010", .Centro = "C2", .Descricao = "Loja"}, amb.Admin)

        Assert.False(cbl.CentrosCusto.Existe(2010, "C1") OrElse cbl.CentrosCusto.Existe(2011, "C1"))
        ' The description is rewritten in all three years, but the existing 2013 record keeps its
        ' type R, while new years get M.
        Assert.Equal({"Obras/M", "Obras/R", "Obras/M"}, {2012, 2013, 2014}.Select(Function(a) cbl.CentrosCusto.Edita(a, "C1")).Select(Function(o) o.Descricao & "/" & o.TipoConta))
        Assert.Equal("M", cbl.CentrosCusto.Edita(2010, "C2").TipoConta)
        Assert.False(cbl.CentrosCusto.Existe(2012, "C2"))
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2012", .Centro = "C3"}, Ambiente.Utilizador("ana")))
        Assert.False(cbl.CentrosCusto.Existe(2012, "C3"))
        ' Rewriting the years where the centre is present needs the right to modify it.
        Dim criador = Ambiente.Utilizador("rui", "Categorias de Informação", "PlanoCentros", "Criar")
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Zalrodor.CentroCusto With {.Centro = "C1", .Descricao = "Outra"}, criador))
        Assert.Equal("Obras", cbl.CentrosCusto.Edita(2012, "C1").Descricao)
    End Sub

    <Fact>
    Public Sub CentrosCusto_EditAndReads()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of CentrosCusto.Zalrodor)()
        ' Add also accepts the engine's own centre object directly.
        s.Add(New CblBE100.CblBECentroCusto With {.Ano = 2013, .Centro = "C1", .Descricao = "Obras"}, amb.Admin)
        s.Add(New CblBE100.CblBECentroCusto With {.Ano = 2013, .Centro = "C2", .Descricao = "Loja"}, amb.Admin)
        s.Edit(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2013", .Centro = "C1", .Descricao = "Obras novas"}, amb.Admin)
        Assert.Equal("Obras novas", amb.Motor.Contabilidade.CentrosCusto.Edita(2013, "C1").Descricao)
        Assert.Equal("Loja", s.GetOne(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2013", .Centro = "C2"}, amb.Admin).Descricao)
        ' GetOne with a centre object returns Nothing when that year has no such centre.
        Assert.Null(s.GetOne(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2014", .Centro = "C2"}, amb.Admin))
        Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.Zalrodor.CentroCusto With {.Ano = "2013", .Centro = "C2", .Descricao = "X"}, Ambiente.Utilizador("ana")))

        Ambiente.Executa("INSERT INTO PlanoCentros (Ano, Centro, Descricao) VALUES (2013, 'C1', 'Obras'), (2014, 'C1', 'Obras'), (2013, 'C2', 'Loja')")
        Assert.Equal({"Ano", "Centro", "Descricao"}, Colunas(s.GetAll(amb.Admin)))
        Assert.Equal(3, s.GetAll(amb.Admin).Tables(0).Rows.Count)
        ' GetOne by code alone returns every year of that centre: two rows for C1 from the three
        ' inserted.
        Assert.Equal({"2013/C1/Obras", "2014/C1/Obras"}, Linhas(s.GetOne("C1", amb.Admin)))
    End Sub

    <Fact>
    Public Sub OutrasRetencoes_AddTakesTheIncomeTypesEntitiesAndPendingByNature()
        Dim amb As New Ambiente
        amb.Motor.Base.OutrosTerceiros.Actualiza(New BasBE100.BasBEOutroTerceiro With {.Terceiro = "T1", .NaturezaTerceiro = "C"})
        amb.Motor.Base.OutrosTerceiros.Actualiza(New BasBE100.BasBEOutroTerceiro With {.Terceiro = "T2", .NaturezaTerceiro = "D"})
        ' R1 names the paying entity type "E" and entity EST, the receiving entity SS, and the
        ' pending codes PAG and REC.
        amb.Motor.Contabilidade.TiposRendimento.Actualiza(New CblBE100.CblBETipoRendimento With {.TipoRendimento = "R1", .TipoEntidadePag = "E", .EntidadePag = "EST",
                                                          .TipoEntidadeRec = "", .EntidadeRec = "SS", .PendenteAGerarPag = "PAG", .PendenteAGerarRec = "REC"})
        Dim s = amb.Servico(Of OutrasRetencoes.Zalrodor)()
        s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "F", .Entidade = "T1", .TipoRendimento = "R1", .Valor = "2.5", .TipoValor = True}, amb.Admin)
        s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "F", .Entidade = "T2", .TipoRendimento = "R1", .Valor = "10"}, amb.Admin)

        Dim r1 = amb.Motor.PagamentosRecebimentos.OutrasRetencoes.Edita("F", "T1", "R1")
        ' The retention entity type comes from the paying side ("E") and the entity from the
        ' receiving side (SS). For T1, whose nature is C, the pending codes stay in order: PAG,
        ' then REC.
        Assert.Equal({"E", "SS", "PAG", "REC"}, {r1.TipoEntidadeRetencao, r1.EntidadeRetencao, r1.PendenteAGerar, r1.PendenteAGerarEstorno})
        ' TipoValor True is stored as 1, and TipoPrazo comes out as 2 without being set here.
        Assert.Equal({1, 2}, {r1.TipoValor, r1.TipoPrazo})
        Assert.Equal(2.5, r1.Valor)
        Dim r2 = amb.Motor.PagamentosRecebimentos.OutrasRetencoes.Edita("F", "T2", "R1")
        ' T2 has nature D, so the pending codes are swapped: REC, then PAG.
        Assert.Equal({"REC", "PAG"}, {r2.PendenteAGerar, r2.PendenteAGerarEstorno})
        Assert.Equal(0, r2.TipoValor)
        ' A client's withholdings are kept under "R": a second one replaces the first.
        amb.Motor.Contabilidade.TiposRendimento.Actualiza(New CblBE100.CblBETipoRendimento With {.TipoRendimento = "R2", .EntidadePag = "EST"})
        s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "C", .Entidade = "T1", .TipoRendimento = "R1", .Valor = "1"}, amb.Admin)
        s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "C", .Entidade = "T1", .TipoRendimento = "R2", .Valor = "1"}, amb.Admin)
        Dim ret = amb.Motor.PagamentosRecebimentos.OutrasRetencoes
        ' Type "C" is stored under "R", and the second withholding for the same client (R2)
        ' replaces the first (R1), leaving only R/T1/R2.
        Assert.Equal({False, False, False, True}, {ret.Existe("C", "T1", "R1"), ret.Existe("C", "T1", "R2"), ret.Existe("R", "T1", "R1"), ret.Existe("R", "T1", "R2")})
        Assert.Equal("O tipo de Rendimento é inexistente !", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "F", .Entidade = "T1", .TipoRendimento = "R9"}, amb.Admin)).Message)
        Assert.Equal("O outro terceiro é inexistente !", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "F", .Entidade = "T9", .TipoRendimento = "R1"}, amb.Admin)).Message)
        ' A user without rights is refused. The existing F/T1/R1 survives, and F/T1/R2 is not
        ' created.
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Zalrodor.OutraRetencao With {.TipoEntidade = "F", .Entidade = "T1", .TipoRendimento = "R2", .Valor = "5"}, Ambiente.Utilizador("ana")))
        Assert.True(ret.Existe("F", "T1", "R1"))
        Assert.False(ret.Existe("F", "T1", "R2"))

        Ambiente.Executa("INSERT INTO OutrasRetencoes (TipoEntidade, Entidade, Valor, TipoValor, TipoRendimento) VALUES ('F', 'T1', 2.5, 1, 'R1'), ('F', 'T2', 10, 0, 'R1'), ('C', 'T1', 3, 1, 'R1')")
        Assert.Equal({"C/T1", "F/T1"}, s.GetAll(amb.Admin).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("TipoEntidade") & "/" & r("Entidade")).OrderBy(Function(x) x))
        ' GetOne takes the entity first, then its type.
        Assert.Equal(2.5, CDbl(s.GetOne("T1", "F", amb.Admin).Tables(0).Rows(0)("Valor")))
        Assert.Empty(s.GetOne("T2", "F", amb.Admin).Tables(0).Rows)
        ' The overload that takes a SQL text runs it as given, returning all three rows.
        Assert.Equal(3, s.GetAll("select * from OutrasRetencoes", amb.Admin).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub ContaCBL_StoredAccountElseTheNextNumberOfTheLength_SetWritesItBack()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of ContaCBL)()
        ' Accounts for plan P1 include a non-numeric one, a four-digit one and an empty one (E5).
        ' Plan P2 holds 500.
        Ambiente.Executa("INSERT INTO CnfTabLigCBL (Tabela, Ano, Plano, Entidade, Coluna, Conta) VALUES (1, 2013, 'P1', 'E1', 2, '007'), (1, 2013, 'P1', 'E2', 2, '009'), (1, 2013, 'P1', 'E3', 2, 'ABC'), (1, 2013, 'P1', 'E4', 2, '1234'), (1, 2013, 'P1', 'E5', 2, ''), (1, 2013, 'P2', 'E6', 2, '500')")

        Assert.Equal("007", s.GetContaCBL("1", "2013", "P1", "E1", "2", amb.Admin))
        Assert.Equal("", s.GetContaCBL("1", "2013", "P1", "E9", "2", amb.Admin))
        Assert.Equal("007", s.GetContaCBLAutomatica("1", "2013", "P1", "E1", "2", amb.Admin))
        ' With no stored account, the expected result is "010": one past 009, the highest
        ' three-digit number in P1. Neither ABC, 1234, the empty account nor plan P2's 500 raises
        ' it.
        Assert.Equal("010", s.GetContaCBLAutomatica("1", "2013", "P1", "E9", "2", amb.Admin))
        ' GetContaCBLAutomatica only computes; E9 still has no stored account afterwards.
        Assert.Equal("", s.GetContaCBL("1", "2013", "P1", "E9", "2", amb.Admin))

        ' SetContaCBLAutomatica treats the empty account of E5 as missing and writes "010". The
        ' next call for E9 then gets "011", and E2 keeps its stored "009".
        Assert.Equal("010", s.SetContaCBLAutomatica("1", "2013", "P1", "E5", "2", amb.Admin))
        Assert.Equal("011", s.SetContaCBLAutomatica("1", "2013", "P1", "E9", "2", amb.Admin))
        Assert.Equal("009", s.SetContaCBLAutomatica("1", "2013", "P1", "E2", "2", amb.Admin))
        Assert.Equal({"010", "011"}, {s.GetContaCBL("1", "2013", "P1", "E5", "2", amb.Admin), s.GetContaCBL("1", "2013", "P1", "E9", "2", amb.Admin)})
        ' The six inserted rows plus one new row for E9 make 7, so E5 was updated in place rather
        ' than duplicated.
        Assert.Equal(7, CInt(Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(GlobalConfig.GetConnectionString(Ambiente.Empresa), CommandType.Text, "select count(*) from CnfTabLigCBL")))
    End Sub

End Class
