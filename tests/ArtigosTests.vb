Imports MotorIIServ

''' <summary>Job 11: items and prices, through the engine stand-in and the SQL replacement.</summary>
Public Class ArtigosTests
    ''' <summary>
    ''' Exact refusal text the services raise when a user lacks the right for the operation; the
    ''' assertions compare the whole message, so any change to the wording in the services breaks
    ''' them.
    ''' </summary>
    Private Const Recusado As String = "O utilizador autenticado não possui permissões para realizar a operação desejada!"

    ''' <summary>
    ''' Writes an Artigo row straight into the SQL table, so the read methods that run queries find
    ''' data. Every row gets VAT '23', type '3', subfamily '01', stock movement 'S', stock 5 and
    ''' average cost 2.5, which later tests read back.
    ''' </summary>
    Private Shared Sub InsereArtigo(artigo As String, descricao As String, familia As String, armazem As String, Optional anulado As Boolean = False)
        ' Arguments bind by position, so @p3 is the warehouse and @p2 the family even though they
        ' appear in the other order in VALUES, because ArmazemSugestao comes before Familia.
        Ambiente.Executa("INSERT INTO Artigo (Artigo, Descricao, Iva, UnidadeBase, TipoArtigo, ArmazemSugestao, Familia, SubFamilia, MovStock, ArtigoAnulado, StkActual, PCMedio, TratamentoSeries) VALUES (@p0, @p1, '23', 'UN', '3', @p3, @p2, '01', 'S', @p4, 5, 2.5, 0)",
                         artigo, descricao, familia, armazem, anulado)
    End Sub

    ''' <summary>
    ''' Takes one column of the first table as text and sorts it, so assertions do not depend on row
    ''' order. An empty table gives an empty array, which Assert.Empty accepts.
    ''' </summary>
    Private Shared Function Coluna(ds As DataSet, nome As String) As String()
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(nome).ToString()).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub Base_AddEditThroughTheEngine_GetOneObjNeedsACode_ReadsRunTheGivenSql()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos)()
        s.Add(New BasBE100.BasBEArtigo With {.Artigo = "A1", .Descricao = "Cabo"}, amb.Admin)
        s.Add(New BasBE100.BasBEArtigo With {.Artigo = "B2", .Descricao = "Ficha"}, amb.Admin)
        s.Edit(New BasBE100.BasBEArtigo With {.Artigo = "A1", .Descricao = "Cabo azul"}, amb.Admin)
        Assert.Equal("Cabo azul", s.GetOneObj("A1", amb.Admin).Descricao)
        Assert.True(s.Existe("B2"))
        Assert.False(s.Existe("C3"))
        ' An empty code is rejected before any lookup with this exact message, rather than
        ' returning Nothing.
        Assert.Equal("O código do Artigo é obrigatório", Assert.Throws(Of Exception)(Function() s.GetOneObj("", amb.Admin)).Message)
        Dim ana = Ambiente.Utilizador("ana")
        ' A user created without rights is refused, and the following check proves that the
        ' refused Add stored nothing.
        Assert.Equal(Recusado, Assert.Throws(Of Exception)(Sub() s.Add(New BasBE100.BasBEArtigo With {.Artigo = "C3"}, ana)).Message)
        Assert.False(s.Existe("C3"))

        ' The SQL reads query the Artigo table itself, so the rows they should see are inserted
        ' there.
        InsereArtigo("A1", "Cabo", "F1", "A1")
        InsereArtigo("B2", "Ficha", "F2", "A1")
        Assert.Equal({"Ficha"}, Coluna(s.GetOne("select Descricao from Artigo where Artigo = 'B2'", amb.Admin), "Descricao"))
        ' A schema-qualified table name must run the same as a bare one; the sorted result is A1,
        ' B2.
        Assert.Equal({"A1", "B2"}, Coluna(s.GetAll("select Artigo from dbo.Artigo", amb.Admin), "Artigo"))
        Assert.Throws(Of Exception)(Function() s.GetAll("select Artigo from Artigo", ana))
    End Sub

    <Fact>
    Public Sub Ellarix_ReadsJoinPricesAndMergeRepeatedRows()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Ellarix)()
        InsereArtigo("A1", "Cabo", "F1", "A1")
        InsereArtigo("B2", "Ficha d'ar", "F2", "A2")
        Ambiente.Executa("INSERT INTO TDU_Precos (CDU_Artigo, CDU_Preco, CDU_IVAInc) VALUES ('A1', 1, 1), ('A1', 2, 1)")

        ' A1 has two price rows in TDU_Precos, yet one row is expected: the join must not repeat
        ' the item per price row.
        Dim um = s.GetOne("A1", amb.Admin)
        Assert.Equal(1, um.Tables(0).Rows.Count)
        Assert.True(CBool(um.Tables(0).Rows(0)("IvaIncluido")))
        ' 2.5 is the PCMedio that InsereArtigo writes, returned under the column name
        ' PrecoCustoMedio.
        Assert.Equal(2.5, CDbl(um.Tables(0).Rows(0)("PrecoCustoMedio")))
        ' B2 has no price row, so the item still comes back, with IvaIncluido as DBNull instead of
        ' being dropped.
        Assert.True(IsDBNull(s.GetOne("B2", amb.Admin).Tables(0).Rows(0)("IvaIncluido")))

        Assert.Equal({"A1", "B2"}, Coluna(s.GetAll("", "", "", amb.Admin), "Artigo"))
        ' The description filter contains an apostrophe and must match as text, without breaking
        ' the query. With type "3" only B2 ("Ficha d'ar") is left.
        Assert.Equal({"B2"}, Coluna(s.GetAll("d'ar", "", "3", amb.Admin), "Artigo"))
        Assert.Equal({"A1"}, Coluna(s.GetAll("", "F1", "", amb.Admin), "Artigo"))
        ' No inserted item has type "9", so the result is an empty table, not an error.
        Assert.Empty(Coluna(s.GetAll("", "", "9", amb.Admin), "Artigo"))
        Assert.Throws(Of Exception)(Function() s.GetAll("", "", "", Ambiente.Utilizador("rui")))

        ' With both filters empty only A1 comes back. Asking for warehouse A2 returns nothing,
        ' even though B2's suggested warehouse is A2.
        Assert.Equal({"A1"}, Coluna(s.GetAllByArmazem("", "", amb.Admin), "Artigo"))
        Assert.Equal({"A1"}, Coluna(s.GetAllByArmazem("A1", "A1", amb.Admin), "Artigo"))
        Assert.Empty(Coluna(s.GetAllByArmazem("", "A2", amb.Admin), "Artigo"))
        Assert.Throws(Of Exception)(Function() s.GetAllByArmazem("", "", Ambiente.Utilizador("ana")))
    End Sub

    <Fact>
    Public Sub Ellarix_GetPrecoVenda_ComparesTheDateAsADateAndTheQuantityRange()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Ellarix)()
        Dim sql = "INSERT INTO TDU_Precos (CDU_Artigo, CDU_TipTer, CDU_UniExp, CDU_DatIni, CDU_DatFin, CDU_QtMin, CDU_QtMax, CDU_Preco) VALUES (@p0, 'T1', @p1, @p2, @p3, @p4, @p5, @p6)"
        Ambiente.Executa(sql, "A1", "U1", #2/1/2013#, #12/31/2013#, 1, 10, 7.5)
        Ambiente.Executa(sql, "A1", "U1", #2/1/2013#, #12/31/2013#, 11, 100, 6)
        ' Three ranges: A1/U1 quantities 1–10 at 7.5, A1/U1 quantities 11–100 at 6, and B2/U2
        ' quantities 0–10 at 3. All are for third-party type T1.
        Ambiente.Executa(sql, "B2", "U2", #1/1/2013#, #12/31/2014#, 0, 10, 3)

        ' October the 15th is sent as 10-15-2013, which compared as text would fall outside.
        Assert.Equal(7.5, s.GetPrecoVenda("A1", "U1", "T1", 4, #10/15/2013#, amb.Admin))
        ' An empty unit does not restrict the unit. Quantity 20 falls in 11–100, so the price is
        ' 6, not 7.5.
        Assert.Equal(6.0, s.GetPrecoVenda("A1", "", "T1", 20, #10/15/2013#, amb.Admin))
        ' 5 March 2014 is inside B2's range, which runs through 2014, so B2's price of 3 applies.
        Assert.Equal(3.0, s.GetPrecoVenda("B2", "", "T1", 2, #3/5/2014#, amb.Admin))
        ' -1 means no row matched. 5 January 2014 is after A1's end date of 31 December 2013.
        Assert.Equal(-1.0, s.GetPrecoVenda("A1", "U1", "T1", 4, #1/5/2014#, amb.Admin))
        ' 200 exceeds the top of both A1 ranges (10 and 100).
        Assert.Equal(-1.0, s.GetPrecoVenda("A1", "U1", "T1", 200, #10/15/2013#, amb.Admin))
        ' An explicit unit must match. A1 has rows only for U1, so U2 finds nothing.
        Assert.Equal(-1.0, s.GetPrecoVenda("A1", "U2", "T1", 4, #10/15/2013#, amb.Admin))
        ' The third-party type must match too. No row exists for T2.
        Assert.Equal(-1.0, s.GetPrecoVenda("A1", "U1", "T2", 4, #10/15/2013#, amb.Admin))
        Assert.Throws(Of Exception)(Function() s.GetPrecoVenda("A1", "U1", "T1", 4, #10/15/2013#, Ambiente.Utilizador("ana")))

        ' A server culture that writes decimals with a comma.
        Dim cultura = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
        ' With a comma as decimal separator, 2.5 must still reach the query as the quantity. It
        ' lies in 1–10, so the expected price is 7.5.
        cultura.NumberFormat.NumberDecimalSeparator = ","
        Dim anterior = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = cultura
        Try
            Assert.Equal(7.5, s.GetPrecoVenda("A1", "U1", "T1", 2.5, #10/15/2013#, amb.Admin))
        Finally
            ' CurrentCulture belongs to the running thread, so it is restored in Finally even when
            ' the assertion fails, leaving later tests unaffected.
            Globalization.CultureInfo.CurrentCulture = anterior
        End Try
    End Sub

    <Fact>
    Public Sub Ellarix_SerialNumbersAndStocksByWarehouse()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Ellarix)()
        InsereArtigo("A1", "Cabo", "F1", "A1")
        ' A10 begins with A1, which shows whether the article filters match exactly or by prefix.
        InsereArtigo("A10", "Ficha", "F1", "A1")
        Ambiente.Executa("INSERT INTO Armazens (Armazem, Descricao) VALUES ('A1', 'Central'), ('A2', 'Loja')")
        Ambiente.Executa("INSERT INTO ArtigoArmazem (Artigo, Armazem, StkActual, PCMedio) VALUES ('A10', 'A2', 4, 1), ('A1', 'A2', 3, 1), ('A1', 'A1', 2, 1)")
        Ambiente.Executa("INSERT INTO ArtigoNumSerie (Artigo, NumSerie, Armazem) VALUES ('A1', 'S1', 'A1'), ('A1', 'S2', 'A2'), ('A10', 'S3', 'A2')")

        ' Serial numbers match the article exactly: S3 belongs to A10 and is left out.
        Assert.Equal({"S1", "S2"}, Coluna(s.GetNumerosSerie("A1", "", amb.Admin), "NumSerie"))
        ' With no article given, the filter is by warehouse alone: S2 and S3 are both in A2.
        Assert.Equal({"S2", "S3"}, Coluna(s.GetNumerosSerie(Nothing, "A2", amb.Admin), "NumSerie"))
        ' Empty filters return all three serial rows.
        Assert.Equal(3, s.GetNumerosSerie("", "", amb.Admin).Tables(0).Rows.Count)
        Assert.Throws(Of Exception)(Function() s.GetNumerosSerie("A1", "", Ambiente.Utilizador("ana")))

        Dim t = s.GetStocksByArmazem("A1", "", amb.Admin).Tables(0)
        ' This list is not sorted, so row order is part of the check: by article, then warehouse.
        ' The rows were inserted with A10 first. A10 appears for the filter "A1", so here the
        ' article filter does match by prefix. Descricao is the warehouse name.
        Assert.Equal({"A1/A1/Central/2", "A1/A2/Loja/3", "A10/A2/Loja/4"},
                     t.Rows.Cast(Of DataRow).Select(Function(r) r("Artigo") & "/" & r("Armazem") & "/" & r("Descricao") & "/" & r("StkActual")))
        ' The item description comes in its own column, DescrArtigo, separate from the warehouse
        ' Descricao.
        Assert.Equal("Cabo", CStr(t.Rows(0)("DescrArtigo")))
        Assert.Equal(1, s.GetStocksByArmazem("A10", "A2", amb.Admin).Tables(0).Rows.Count)
        Assert.Throws(Of Exception)(Function() s.GetStocksByArmazem("A1", "", Ambiente.Utilizador("rui")))
    End Sub

    <Fact>
    Public Sub Flag_AddWritesDefaultsAndTheEuroPrice_GetOneObjMapsItBack()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Flag)()
        Dim a As New MotorIIObj.Flag.Artigo With {.Artigo = "A1", .Descricao = "Cabo", .PVP1 = 10, .PVP6 = 60, .MovStock = True}
        s.Add(a, amb.Admin)
        s.Add(New MotorIIObj.Flag.Artigo With {.Artigo = "B2", .Descricao = "Ficha", .UnidadeBase = "KG", .IVA = "23", .PVP2 = 5}, amb.Admin)
        ' Add writes its defaults onto the object that was passed in, so they are read from a
        ' itself. The warehouse default is A1, VAT is "00", families are "001" and the brand is
        ' empty.
        Assert.Equal({"00", "UN", "1", "A1", "001", "001", ""}, {a.IVA, a.UnidadeBase, a.TipoArtigo, a.Armazem, a.Familia, a.SubFamilia, a.Marca})

        ' Prices are kept per article, currency and unit. B2 was added with unit KG, so its euro
        ' price is found under KG.
        Dim preco = amb.Motor.Base.ArtigosPrecos.Edita("B2", "EUR", "KG")
        Assert.Equal(5.0, preco.PVP2)
        Dim lido = s.GetOneObj("A1", amb.Admin)
        Assert.Equal({"Cabo", "UN", "00", "A1"}, {lido.Descricao, lido.UnidadeBase, lido.IVA, lido.Armazem})
        Assert.True(lido.MovStock)
        ' Prices that were not set come back as zero.
        Assert.Equal({10.0, 0, 0, 0, 0, 60}, {lido.PVP1, lido.PVP2, lido.PVP3, lido.PVP4, lido.PVP5, lido.PVP6})
        Assert.Equal(5.0, s.GetOneObj("B2", amb.Admin).PVP2)

        ' The article code is checked before the description; each check has its own message.
        Assert.Equal("O Artigo é obrigatório", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Flag.Artigo With {.Descricao = "X"}, amb.Admin)).Message)
        Assert.Equal("A Descrição é obrigatória", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Flag.Artigo With {.Artigo = "C3"}, amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.Flag.Artigo With {.Artigo = "C3", .Descricao = "X"}, Ambiente.Utilizador("ana")))
        Assert.False(s.Existe("C3"))
        ' A refused Add leaves no item and no price record behind.
        Assert.Null(amb.Motor.Base.ArtigosPrecos.Edita("C3", "EUR", "UN"))
    End Sub

    <Fact>
    Public Sub Flag_EditCopiesTheFieldsOntoTheStoredItemAndReplacesThePrices()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Flag)()
        s.Add(New MotorIIObj.Flag.Artigo With {.Artigo = "A1", .Descricao = "Cabo", .PVP1 = 10, .MovStock = True}, amb.Admin)
        s.Add(New MotorIIObj.Flag.Artigo With {.Artigo = "B2", .Descricao = "Ficha", .PVP1 = 7}, amb.Admin)

        s.Edit(New MotorIIObj.Flag.Artigo With {.Artigo = "A1", .Descricao = "Cabo azul", .Familia = "F9", .Armazem = "A3", .MovStock = False,
                                                .CodBarras = "560", .Desconto = 5, .TrataLotes = True, .PVP1 = 12, .PVP3 = 30}, amb.Admin)
        Dim guardado = amb.Motor.Base.Artigos.Edita("A1")
        ' The edit copies its fields onto the stored item. MovStock False is stored as "N". VAT
        ' and unit were not set in the edit, so they keep the "00" and "UN" defaults written at
        ' Add.
        Assert.Equal({"Cabo azul", "F9", "A3", "N", "560", "00", "UN"}, {guardado.Descricao, guardado.Familia, guardado.ArmazemSugestao, guardado.MovStock, guardado.CodBarras, guardado.IVA, guardado.UnidadeBase})
        Assert.True(guardado.TrataLotes)
        Assert.Equal(5.0, guardado.Desconto)
        Dim preco = amb.Motor.Base.ArtigosPrecos.Edita("A1", "EUR", "UN")
        ' The prices are replaced as a whole: PVP1 becomes 12, PVP3 becomes 30, and PVP2, left
        ' unset, is 0.
        Assert.Equal({12.0, 0, 30}, {preco.PVP1, preco.PVP2, preco.PVP3})
        ' Editing A1 must not touch B2's prices.
        Assert.Equal(7.0, amb.Motor.Base.ArtigosPrecos.Edita("B2", "EUR", "UN").PVP1)

        ' Edit does not create missing items; it fails with this message instead.
        Assert.Equal("O artigo não existe!", Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.Flag.Artigo With {.Artigo = "C3", .Descricao = "X"}, amb.Admin)).Message)
        Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.Flag.Artigo With {.Artigo = "B2", .Descricao = "Y"}, Ambiente.Utilizador("ana")))
        ' A refused edit leaves the stored description unchanged.
        Assert.Equal("Ficha", amb.Motor.Base.Artigos.Edita("B2").Descricao)
    End Sub

    <Fact>
    Public Sub Flag_GetAllFilters_StockAndPricesNeedACode()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Artigos.Flag)()
        InsereArtigo("A1", "Cabo", "F1", "A1")
        InsereArtigo("B2", "Cabo fino", "F2", "A1", True)
        InsereArtigo("C3", "Ficha", "F1", "A1")
        InsereArtigo("D4", "Cabo sem preço", "F1", "A1")
        ' D4 gets no euro price row, and it appears in none of the GetAll results below. Items
        ' without a price in ArtigoMoeda are therefore left out.
        Ambiente.Executa("INSERT INTO ArtigoMoeda (Artigo, Moeda, Unidade, PVP1) VALUES ('A1', 'EUR', 'UN', 1), ('B2', 'EUR', 'UN', 2), ('C3', 'EUR', 'UN', 3)")
        Ambiente.Executa("INSERT INTO INV_ValoresActuaisStock (Artigo, Armazem, Stock, DataStock, Bloqueado) VALUES ('A1', 'A1', 4, @p0, 1), ('C3', 'A1', 1, @p0, 0)", #3/1/2024#)

        Dim todos = s.GetAll("", Nothing, Nothing, amb.Admin)
        ' The third filter is the cancelled flag. Nothing means no filter, so cancelled B2 is
        ' included.
        Assert.Equal({"A1", "B2", "C3"}, Coluna(todos, "Artigo"))
        Assert.Equal(2.0, CDbl(todos.Tables(0).Select("Artigo = 'B2'")(0)("PVP1")))
        ' "Cabo" matches A1 and B2. D4 also contains "Cabo" but has no price, so it stays out.
        Assert.Equal({"A1", "B2"}, Coluna(s.GetAll("Cabo", "", Nothing, amb.Admin), "Artigo"))
        Assert.Equal({"A1"}, Coluna(s.GetAll("Cabo", "F1", Nothing, amb.Admin), "Artigo"))
        Assert.Equal({"A1", "C3"}, Coluna(s.GetAll("", "F1", Nothing, amb.Admin), "Artigo"))
        ' True returns only cancelled items; False returns only active ones.
        Assert.Equal({"B2"}, Coluna(s.GetAll("", "", True, amb.Admin), "Artigo"))
        Assert.Equal({"A1"}, Coluna(s.GetAll("Cabo", "", False, amb.Admin), "Artigo"))
        Assert.Equal({"A1", "C3"}, Coluna(s.GetAll("", "F1", False, amb.Admin), "Artigo"))
        Dim ana = Ambiente.Utilizador("ana")
        Assert.Throws(Of Exception)(Function() s.GetAll("Cabo", "", Nothing, ana))
        Assert.Throws(Of Exception)(Function() s.GetAll("", "", Nothing, ana))
        Assert.Throws(Of Exception)(Function() s.GetStock("A1", ana))
        Assert.Throws(Of Exception)(Function() s.GetPrecos("C3", ana))

        Dim stock = s.GetStock("A1", amb.Admin).Tables(0)
        Assert.Equal(4.0, CDbl(stock.Rows(0)("Stock")))
        Assert.Equal(#3/1/2024#, CDate(stock.Rows(0)("DataStock")))
        Assert.True(CBool(stock.Rows(0)("Bloqueado")))
        ' An empty code returns Nothing rather than an empty table or an error.
        Assert.Null(s.GetStock("", amb.Admin))
        Assert.Equal({"EUR"}, Coluna(s.GetPrecos("C3", amb.Admin), "Moeda"))
        ' A missing code for GetPrecos also returns Nothing.
        Assert.Null(s.GetPrecos(Nothing, amb.Admin))
    End Sub

    <Fact>
    Public Sub ArtigosMoedas_ReadsTheEuroUnitRecord_FlagJoinsBothObjects()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of ArtigosMoedas.Flag)()
        ' These Add overloads take no user. The first two records are euro prices under UN and KG.
        s.Add(New BasBE100.BasBEArtigoMoeda With {.Artigo = "A1", .Moeda = "EUR", .Unidade = "UN", .PVP1 = 4})
        s.Add(New BasBE100.BasBEArtigoMoeda With {.Artigo = "B2", .Moeda = "EUR", .Unidade = "KG", .PVP1 = 9})
        s.Add(New MotorIIObj.Ellarix.ArtigoMoeda With {.Artigo = "C3", .Moeda = "EUR", .Unidade = "UN", .PVP2 = 8})
        Assert.Equal(4.0, s.GetOne("A1").PVP1)
        ' Only the euro record for unit UN is read, so B2, priced under KG, gives Nothing.
        Assert.Null(s.GetOne("B2"))
        Assert.Equal(8.0, s.GetOne("C3").PVP2)

        ' The Flag record with the same article, currency and unit replaces A1's PVP1 of 4 with 5.
        s.Add(New MotorIIObj.Flag.ArtigoMoeda With {.Artigo = "A1", .Moeda = "EUR", .Unidade = "UN", .PVP1 = 5}, amb.Admin)
        Dim f = s.GetOne("A1", amb.Admin)
        Assert.Equal({"A1", "EUR", "UN"}, {f.Artigo, f.Moeda, f.Unidade})
        Assert.Equal(5.0, f.PVP1)
        f.PVP3 = 6
        ' Editing keeps the fields that were not changed: PVP1 stays 5 while PVP3 becomes 6.
        s.Editar(f, amb.Admin)
        Assert.Equal({5.0, 6.0}, {s.GetOne("A1").PVP1, s.GetOne("A1").PVP3})
        ' The read that takes a user has the same UN rule and gives Nothing for B2.
        Assert.Null(s.GetOne("B2", amb.Admin))
    End Sub

End Class
