Imports MotorIIObj
Imports MotorIIServ

''' <summary>Job 6: clients through Clientes and its Ellarix, Flag and DebDirecto classes.</summary>
Public Class ClientesTests

    ''' <summary>
    ''' Unlike a sorted helper, this keeps the row order returned, so assertions built on it also
    ''' check the query's ORDER BY or paging.
    ''' </summary>
    Private Shared Function Linhas(ByVal ds As DataSet, Optional ByVal coluna As String = "Cliente") As String()
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(coluna).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' Third-party type "01" and operation place "0" are the defaults. The Ellarix Add rejects
    ''' either when empty, as the error test shows.
    ''' </summary>
    Private Shared Function NovoEllarix(ByVal codigo As String, ByVal nome As String, ByVal mercado As _Cliente.enumTipoMercado, Optional ByVal tipo As String = "01", Optional ByVal local As String = "0") As MotorIIObj.Ellarix.Cliente
        Return New MotorIIObj.Ellarix.Cliente With {.Cliente = codigo, .Nome = nome, .TipoMercado = mercado, .TipoTerceiro = tipo, .LocalOperacao = local}
    End Function

    <Fact>
    Public Sub Clientes_AddFillsDefaultsAndWritesTheAccount_EditUpdatesBoth_DeleteRemoves()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Clientes)()
        ' The second argument is the client's ledger account, which GetContaCBL returns later.
        s.Add(New BasBE100.BasBECliente With {.Cliente = "C1", .Nome = "Ana"}, "211101", amb.Admin)
        s.Add(New BasBE100.BasBECliente With {.Cliente = "C2", .Nome = "Rui", .Pais = "ES", .Moeda = "USD", .CondPag = "2", .ModoPag = "NUM",
              .DataCriacao = #1/2/2020#}, "211102", amb.Admin)
        Dim c1 = amb.Motor.Base.Clientes.Edita("C1"), c2 = amb.Motor.Base.Clientes.Edita("C2")
        ' Missing fields get defaults: EUR, PT, payment condition "1" and mode "DEP". A client in
        ' PT is left with no market, while C2 in ES gets market "2".
        Assert.Equal({"EUR", "PT", "1", "DEP", Nothing}, {c1.Moeda, c1.Pais, c1.CondPag, c1.ModoPag, c1.TipoMercado})
        ' Only the date part is compared, so the time carried by the default creation date does
        ' not matter.
        Assert.Equal(Date.Today, c1.DataCriacao.Date)
        Assert.Equal({"USD", "ES", "2", "NUM", "2"}, {c2.Moeda, c2.Pais, c2.CondPag, c2.ModoPag, c2.TipoMercado})
        ' A creation date that was supplied is kept, not replaced by today.
        Assert.Equal(#1/2/2020#, c2.DataCriacao)
        Assert.Equal("211101", s.GetContaCBL("C1", amb.Admin))
        Assert.Equal("211102", s.GetContaCBL("C2", amb.Admin))

        c2.Nome = "Rui Lda"
        ' Edit also rewrites the account, for C2 only; C1's account must stay as it was.
        s.Edit(c2, "211199", amb.Admin)
        Assert.Equal("Rui Lda", amb.Motor.Base.Clientes.Edita("C2").Nome)
        Assert.Equal("211199", s.GetContaCBL("C2", amb.Admin))
        Assert.Equal("211101", s.GetContaCBL("C1", amb.Admin))

        s.Delete("C1", amb.Admin)
        Assert.False(s.Existe("C1"))
        Assert.True(s.Existe("C2"))

        ' GetOne and GetAll run the given SQL against the Clientes table, so rows are inserted
        ' there.
        Ambiente.Executa("INSERT INTO Clientes (Cliente, Nome) VALUES ('C1', 'Ana'), ('C2', 'Rui Lda')")
        Assert.Equal({"Rui Lda"}, Linhas(s.GetOne("SELECT Nome FROM Clientes WHERE Cliente = 'C2'", amb.Admin), "Nome"))
        Assert.Equal({"C1", "C2"}, Linhas(s.GetAll("SELECT Cliente FROM Clientes ORDER BY Cliente", amb.Admin)))
    End Sub

    <Fact>
    Public Sub Ellarix_AccountFollowsTheMarket_EditLoadsTheStoredClient_ReadsJoinTheThirdPartyTypes()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Clientes.Ellarix)()
        s.AddArr({NovoEllarix("C1", "Ana", _Cliente.enumTipoMercado.Nacional),
                  NovoEllarix("C2", "Rui", _Cliente.enumTipoMercado.Externo)}, amb.Admin)
        ' The account follows the market: Nacional gives 2113, Externo gives 2111, and below,
        ' Intracomunitario gives 2112.
        Assert.Equal("2113", s.GetContaCBL("C1", amb.Admin))
        Assert.Equal("2111", s.GetContaCBL("C2", amb.Admin))

        Dim antes = amb.Motor.Base.Clientes.Edita("C2")
        antes.Limitecredito = 500
        ' A credit limit is set on the stored client outside the service. It must survive the
        ' Ellarix edit, which therefore updates the stored client instead of replacing it.
        amb.Motor.Base.Clientes.Actualiza(antes)
        Dim e = NovoEllarix("C2", "Rui Lda", _Cliente.enumTipoMercado.Intracomunitario, "02")
        e.Pais = "ES"
        s.Edit(e, amb.Admin)
        Dim c2 = amb.Motor.Base.Clientes.Edita("C2")
        ' Intracomunitario is stored as market "1".
        Assert.Equal({"Rui Lda", "ES", "1", "02"}, {c2.Nome, c2.Pais, c2.TipoMercado, c2.TipoTerceiro})
        Assert.Equal(500, c2.Limitecredito)
        Assert.Equal("2112", s.GetContaCBL("C2", amb.Admin))
        Assert.Equal("2113", s.GetContaCBL("C1", amb.Admin))

        s.Delete("C1", amb.Admin)
        Assert.False(s.Existe("C1"))

        Ambiente.Executa("INSERT INTO TipoTerceiros (TipoTerceiro, Descricao) VALUES ('01', 'Particular'), ('02', 'Empresa')")
        ' TipoCli is the column returned as TipoMercado. Type descriptions come from
        ' TipoTerceiros.
        Ambiente.Executa("INSERT INTO Clientes (Cliente, Nome, TipoTerceiro, TipoCli) VALUES ('C1', 'Ana', '01', '0'), ('C2', 'Rui Lda', '02', '1')")
        Dim um = s.GetOne("C2", amb.Admin).Tables(0)
        Assert.Equal({"Rui Lda", "02", "1"}, {CStr(um.Rows(0)("Nome")), CStr(um.Rows(0)("TipoTerceiro")), CStr(um.Rows(0)("TipoMercado"))})
        ' The join with TipoTerceiros must yield exactly one row per client.
        Assert.Equal(1, um.Rows.Count)
        Assert.Equal({"C1", "C2"}, Linhas(s.GetAll(amb.Admin)))
        Assert.Equal({"C2"}, Linhas(s.GetAllByTipoTerceiro("02", amb.Admin)))
    End Sub

    <Fact>
    Public Sub Flag_AccountAndUserFieldsRoundTrip_ReadByFragmentsAndByNif()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Clientes.Flag)()
        For Each c In {New MotorIIObj.Flag.Cliente With {.Cliente = "C1", .Nome = "Ana", .NumContribuinte = "500000000", .LocalOperacao = "0", .ContaCBL = "211101"},
                       New MotorIIObj.Flag.Cliente With {.Cliente = "C2", .Nome = "Rui", .NumContribuinte = "500000001", .LocalOperacao = "0", .ContaCBL = "211102", .Morada2 = "2.º"}}
            s.Add(c, amb.Admin)
        Next
        Dim f = s.GetOneObj("C2", amb.Admin)
        ' The country was not given and reads back as the default "PT".
        Assert.Equal({"Rui", "500000001", "211102", "2.º", "PT"}, {f.Nome, f.NumContribuinte, f.ContaCBL, f.Morada2, f.Pais})

        f.Nome = "Rui Lda"
        f.EmailFaturacao = "rui@x.pt"
        f.ContaCBL = "211199"
        s.Edit(f, amb.Admin)
        Dim r = amb.Motor.Base.Clientes.Edita("C2")
        ' Edit copies the name to the fiscal name as well, and writes the billing e-mail to the
        ' user field CDU_EmailFaturacao.
        Assert.Equal({"Rui Lda", "Rui Lda", "rui@x.pt"}, {r.Nome, r.NomeFiscal, CStr(r.CamposUtil("CDU_EmailFaturacao").Valor)})
        Assert.Equal("211199", s.GetOneObj("C2", amb.Admin).ContaCBL)
        ' A client read back without user fields set saves as read.
        Dim f1 = s.GetOneObj("C1", amb.Admin)
        ' A user field that was never written reads back as Nothing, and the edit that follows
        ' must accept it.
        Assert.Null(f1.EmailFaturacao)
        f1.Nome = "Ana Lda"
        s.Edit(f1, amb.Admin)
        Assert.Equal("Ana Lda", amb.Motor.Base.Clientes.Edita("C1").Nome)
        Assert.Equal("211101", s.GetOneObj("C1", amb.Admin).ContaCBL)

        ' The rows the ERP would have written for the two clients.
        Ambiente.Executa("INSERT INTO Clientes (Cliente, Nome, NumContrib) VALUES ('C1', 'Ana', '500000000'), ('C2', 'Rui Lda', '500000001')")
        Dim porNif = s.GetOneObjByNIF("500000001", amb.Admin)
        Assert.Equal({"C2", "Rui Lda", "211199"}, {porNif.Cliente, porNif.Nome, porNif.ContaCBL})
        ' An unknown NIF gives Nothing, not an exception.
        Assert.Null(s.GetOneObjByNIF("999999990", amb.Admin))
        ' Arguments are code, name and NIF fragments. "5000" matches the start of both NIFs.
        Assert.Equal({"C1", "C2"}, Linhas(s.GetAll("C", "", "5000", amb.Admin)))
        ' "lda" matches "Rui Lda" regardless of case. "01" matches the end of 500000001 only, so
        ' fragments match anywhere in the value.
        Assert.Equal({"C2"}, Linhas(s.GetAll("", "lda", "01", amb.Admin)))
    End Sub

    <Fact>
    Public Sub DebDirecto_UserFieldsRoundTrip_ListsFilterByAgreementAndPage()
        Dim amb As New Ambiente
        For Each c In {"C1", "C2"}
            ' Clients are created through the base service with account "2111"; the DebDirecto
            ' edit must leave that account alone.
            amb.Servico(Of Clientes)().Add(New BasBE100.BasBECliente With {.Cliente = c, .Nome = "Cliente " & c, .LocalOperacao = "0"}, "2111", amb.Admin)
        Next
        Dim s = amb.Servico(Of Clientes.DebDirecto)()
        Dim d = s.GetOneObj("C1", amb.Admin)
        Assert.Equal("Cliente C1", d.Nome)
        d.AcordoDebitoDirecto = True
        d.ProcessarDebDirecto = True
        d.NumAutorizacao = "AUT-7"
        d.DataAutorizacao = #5/1/2024#
        s.Edit(d, amb.Admin)
        Assert.Equal("2111", s.GetContaCBL("C1", amb.Admin))
        Dim lido = s.GetOneObj("C1", amb.Admin)
        Assert.True(lido.AcordoDebitoDirecto And lido.ProcessarDebDirecto)
        Assert.Equal("AUT-7", lido.NumAutorizacao)
        Assert.Equal(#5/1/2024#, lido.DataAutorizacao)
        Dim sem = s.GetOneObj("C2", amb.Admin)
        Assert.Null(sem.NumAutorizacao)
        Assert.False(sem.AcordoDebitoDirecto)
        ' Without stored values, the direct-debit fields read as Nothing, False and Date.MinValue.
        Assert.Equal(Date.MinValue, sem.DataAutorizacao)
        ' A missing client gives Nothing here, while the Flag read throws for the same case.
        Assert.Null(s.GetOneObj("C9", amb.Admin))

        Ambiente.Executa("INSERT INTO Clientes (Cliente, Nome, CDU_AcordoDebDirecto, CDU_ProcessarDebDirecto) VALUES ('C1', 'Ana', 1, 1), ('C2', 'Rui', 1, 0), ('X3', 'Eva', 0, 0)")
        Assert.Equal(3, s.GetAll("", amb.Admin).Tables(0).Rows.Count)
        Assert.Equal({"C1", "C2"}, Linhas(s.GetAll("C", amb.Admin)))
        ' Both flags must be set. C2 has the agreement but not processing, so only C1 is listed.
        Assert.Equal({"C1"}, Linhas(s.GetAllDebDirecto("", amb.Admin)))
        Assert.Empty(Linhas(s.GetAllDebDirecto("X", amb.Admin)))
        ' -1 for page and size turns paging off and returns every row.
        Assert.Equal(3, s.GetAllByPage(amb.Admin, -1, -1, "").Tables(0).Rows.Count)
        Assert.Equal({"X3"}, Linhas(s.GetAllByPage(amb.Admin, -1, -1, "X")))
        ' Pages are numbered from 1, in client order C1, C2, X3. Page 2 of size 2 skips two rows
        ' and leaves X3.
        Assert.Equal({"X3"}, Linhas(s.GetAllByPage(amb.Admin, 2, 2, "")))
        ' The filter applies before paging: "C" keeps C1 and C2, and page 2 of size 1 is C2.
        Assert.Equal({"C2"}, Linhas(s.GetAllByPage(amb.Admin, 2, 1, "C")))
    End Sub

    <Fact>
    Public Sub Mistakes_EmptyTypeOrPlace_MissingClient_RefusedPermission()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of Clientes.Ellarix)()
        Dim semLocal = NovoEllarix("C1", "Ana", _Cliente.enumTipoMercado.Nacional)
        semLocal.LocalOperacao = ""
        ' A client with an empty operation place is rejected with this message before anything is
        ' stored.
        Assert.Equal("O Local de Operacao não está preenchido", Assert.Throws(Of Exception)(Sub() s.Add(semLocal, amb.Admin)).Message)
        Dim semTipo = NovoEllarix("C1", "Ana", _Cliente.enumTipoMercado.Nacional)
        semTipo.TipoTerceiro = ""
        Assert.Equal("O Tipo de terceiro não está preenchido", Assert.Throws(Of Exception)(Sub() s.Add(semTipo, amb.Admin)).Message)
        Assert.False(s.Existe("C1"))
        ' Edit never creates a client; it reports that the client does not exist.
        Assert.Equal("O cliente não existe", Assert.Throws(Of Exception)(Sub() s.Edit(NovoEllarix("C9", "X", 0), amb.Admin)).Message)
        Dim flag = amb.Servico(Of Clientes.Flag)()
        Assert.Equal("O cliente não existe", Assert.Throws(Of Exception)(Sub() flag.Edit(New MotorIIObj.Flag.Cliente With {.Cliente = "C9", .Nome = "X"}, amb.Admin)).Message)
        ' Unlike DebDirecto, the Flag read throws for a missing client.
        Assert.Equal("O cliente não existe", Assert.Throws(Of Exception)(Function() flag.GetOneObj("C9", amb.Admin)).Message)

        ' This user may only consult Clientes.
        Dim ana = Ambiente.Utilizador("ana", "Categorias de Informação", "Clientes", "Consultar")
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Sub() s.Add(NovoEllarix("C1", "Ana", 0), ana)).Message)
        Assert.False(s.Existe("C1"))
        ' A consult right lets reads run. The Clientes table has no rows yet, so the list is
        ' empty.
        Assert.Empty(Linhas(s.GetAll(ana)))
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Function() s.GetAll(Ambiente.Utilizador("rui"))).Message)
    End Sub

End Class
