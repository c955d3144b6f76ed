Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj
Imports MotorIIServ

''' <summary>Jobs 7 to 10: suppliers, other third parties, associated entities, third parties' bank accounts.</summary>
Public Class TerceirosTests

    ''' <summary>
    ''' Flattens the first table of a DataSet into one column's values as strings, in row order, so
    ''' that result sets can be compared with plain arrays.
    ''' </summary>
    Private Shared Function Linhas(ByVal ds As DataSet, ByVal coluna As String) As String()
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(coluna).ToString()).ToArray()
    End Function

    ''' <summary>The CnfTabLigCBL account of an entity of a table for this year's plan 001.</summary>
    Private Shared Function Conta(ByVal tabela As Integer, ByVal entidade As String) As Object
        ' ExecuteScalar gives Nothing when no row matches, and callers turn the result into text
        ' with CStr.
        Return SqlHelper.ExecuteScalar(GlobalConfig.GetConnectionString(Ambiente.Empresa), CommandType.Text,
            "SELECT Conta FROM CnfTabLigCBL WHERE Tabela = @p0 AND Ano = @p1 AND Plano = '001' AND Entidade = @p2 AND Coluna = 1",
            New SqlClient.SqlParameter("@p0", tabela), New SqlClient.SqlParameter("@p1", Date.Today.Year), New SqlClient.SqlParameter("@p2", entidade))
    End Function

    <Fact>
    Public Sub Fornecedores_AddEditWriteRecordAndAccount_ReadByCodeSqlAndNif()
        Dim amb As New Ambiente
        ' amb.Servico(Of T) supplies the service under test, and each call here passes amb.Admin
        ' as the permission.
        Dim s = amb.Servico(Of Fornecedores)()
        ' The second argument of Add is the account that GetContaCBL later returns for the
        ' supplier.
        s.Add(New BasBE100.BasBEFornecedor With {.Fornecedor = "F1", .Nome = "Alfa", .LocalOperacao = "0"}, "221101", amb.Admin)
        ' The code "F'2" contains a quote, so every write and read below must cope with an
        ' apostrophe in the key; Beta also sets currency, country, payment terms and payment mode
        ' explicitly.
        s.Add(New BasBE100.BasBEFornecedor With {.Fornecedor = "F'2", .Nome = "Beta", .LocalOperacao = "0", .Pais = "ES", .Moeda = "USD", .CondPag = "3", .ModoPag = "CHQ"}, "221102", amb.Admin)
        Dim f1 = s.GetOneObj("F1", amb.Admin), f2 = s.GetOneObj("F'2", amb.Admin)
        ' Fields left empty on Add come back as EUR, PT, "1" and DEP, and DataCriacao is set to
        ' today.
        Assert.Equal({"EUR", "PT", "1", "DEP"}, {f1.Moeda, f1.Pais, f1.CondPag, f1.ModoPag})
        Assert.Equal(Date.Today, f1.DataCriacao.Date)
        Assert.Equal({"USD", "ES", "3", "CHQ"}, {f2.Moeda, f2.Pais, f2.CondPag, f2.ModoPag})
        Assert.Equal("221102", s.GetContaCBL("F'2", amb.Admin))

        f2.Nome = "Beta Lda"
        ' Edit replaces both the record and the account, 221102 becoming 221199, while F1 keeps
        ' 221101.
        s.Edit(f2, "221199", amb.Admin)
        Assert.Equal("Beta Lda", s.GetOneObj("F'2", amb.Admin).Nome)
        Assert.Equal("221199", s.GetContaCBL("F'2", amb.Admin))
        Assert.Equal("221101", s.GetContaCBL("F1", amb.Admin))
        ' An unknown code gives Nothing here, unlike the Flag service, which throws for it.
        Assert.Null(s.GetOneObj("F9", amb.Admin))

        ' The rows the ERP would have written.
        Ambiente.Executa("INSERT INTO Fornecedores (Fornecedor, Nome, NumContrib) VALUES ('F1', 'Alfa', '500100100'), ('F''2', 'Beta Lda', '500100101')")
        ' GetOne and GetAll run the given SELECT as written and return its DataSet, so they see
        ' only the rows inserted by hand.
        Assert.Equal({"Beta Lda"}, Linhas(s.GetOne("SELECT Nome FROM Fornecedores WHERE NumContrib = '500100101'", amb.Admin), "Nome"))
        Assert.Equal(2, s.GetAll("SELECT * FROM Fornecedores", amb.Admin).Tables(0).Rows.Count)
        Dim porNif = s.GetOneObjByNIF("500100101", amb.Admin)
        ' The inserted row has no country; the expected "ES" matches what Add set for F'2.
        Assert.Equal({"F'2", "Beta Lda", "ES"}, {porNif.Fornecedor, porNif.Nome, porNif.Pais})
        Assert.Null(s.GetOneObjByNIF("999999990", amb.Admin))
    End Sub

    <Fact>
    Public Sub FornecedoresFlag_AddEditGetOneObjGetAll_AndTheirMistakes()
        Dim amb As New Ambiente
        ' This service's Add and Edit take no account argument.
        Dim s = amb.Servico(Of Fornecedores.Flag)()
        For Each c In {"F1", "F2"}
            s.Add(New Flag.Fornecedor With {.Fornecedor = c, .Nome = "Fornecedor " & c, .LocalOperacao = "0", .TipoMercado = _Fornecedor.enumTipoMercado.Intracomunitario}, amb.Admin)
        Next
        ' A supplier added without an account reports "0" from GetContaCBL.
        Assert.Equal("0", s.GetContaCBL("F2", amb.Admin))
        Dim f = s.GetOneObj("F2", amb.Admin)
        Assert.Equal({"Fornecedor F2", "EUR", "0"}, {f.Nome, f.Moeda, f.LocalOperacao})
        Assert.Equal(_Fornecedor.enumTipoMercado.Intracomunitario, f.TipoMercado)

        ' Edit is expected to write name, PessoaSingular and LocalOperacao, and to leave F1
        ' untouched.
        f.Nome = "Beta"
        f.PessoaSingular = True
        f.LocalOperacao = "1"
        s.Edit(f, amb.Admin)
        Dim lido = s.GetOneObj("F2", amb.Admin)
        Assert.Equal({"Beta", "1"}, {lido.Nome, lido.LocalOperacao})
        Assert.True(lido.PessoaSingular)
        Assert.Equal("Fornecedor F1", s.GetOneObj("F1", amb.Admin).Nome)

        Ambiente.Executa("INSERT INTO Fornecedores (Fornecedor, Nome, Local, TipoFor) VALUES ('F1', 'Alfa', 'Porto', '0'), ('F2', 'Beta', 'Braga', '1')")
        Dim todos = s.GetAll(amb.Admin)
        ' GetAll renames columns, Local coming back as Localidade and TipoFor as TipoMercado, and
        ' keeps insertion order.
        Assert.Equal({"Porto", "Braga"}, Linhas(todos, "Localidade"))
        Assert.Equal({"0", "1"}, Linhas(todos, "TipoMercado"))

        ' Add without LocalOperacao throws this exact text, and nothing is recorded, so F3 has no
        ' account.
        Assert.Equal("O Local de Operacao não está preenchido", Assert.Throws(Of Exception)(Sub() s.Add(New Flag.Fornecedor With {.Fornecedor = "F3", .Nome = "X"}, amb.Admin)).Message)
        Assert.Null(CObj(s.GetContaCBL("F3", amb.Admin)))
        ' Both Edit and GetOneObj of an unknown code throw "O Fornecedor não existe".
        Assert.Equal("O Fornecedor não existe", Assert.Throws(Of Exception)(Sub() s.Edit(New Flag.Fornecedor With {.Fornecedor = "F9", .Nome = "X", .LocalOperacao = "0"}, amb.Admin)).Message)
        Assert.Equal("O Fornecedor não existe", Assert.Throws(Of Exception)(Function() s.GetOneObj("F9", amb.Admin)).Message)
        ' ana holds only "Consultar" on Fornecedores, so Add is refused and F3 is not created, as
        ' Existe confirms.
        Dim ana = Ambiente.Utilizador("ana", "Categorias de Informação", "Fornecedores", "Consultar")
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Sub() s.Add(New Flag.Fornecedor With {.Fornecedor = "F3", .Nome = "X", .LocalOperacao = "0"}, ana)).Message)
        Assert.False(amb.Motor.Base.Fornecedores.Existe("F3"))
    End Sub

    <Fact>
    Public Sub OutrosTerceiros_AddEditWriteRecordAndAccount_ReadByCodeSqlAndNif()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of MotorIIServ.OutrosTerceiros)()
        ' T1 is given a NIF, and T'2 is given only a country.
        s.Add(New MotorIIObj.OutrosTerceiros With {.Terceiro = "T1", .Nome = "Ana", .NumContribuinte = "200000001"}, amb.Admin)
        s.Add(New MotorIIObj.OutrosTerceiros With {.Terceiro = "T'2", .Nome = "Rui", .Pais = "ES"}, amb.Admin)
        ' Reading back through Motor.Base shows what Add filled in: TipoEntidade "R",
        ' NaturezaTerceiro "C", Moeda EUR, and Pais as given.
        Dim t2 = amb.Motor.Base.OutrosTerceiros.Edita("T'2")
        Assert.Equal({"R", "C", "EUR", "ES"}, {t2.TipoEntidade, t2.NaturezaTerceiro, t2.Moeda, t2.Pais})
        ' Conta(3, ...) reads the CnfTabLigCBL account for table 3, which is "0" for both third
        ' parties since Add takes no account.
        Assert.Equal("0", CStr(Conta(3, "T'2")))
        Assert.Equal("0", CStr(Conta(3, "T1")))

        ' Edit replaces name, address, country and NIF, while TipoEntidade stays "R".
        s.Edit(New MotorIIObj.OutrosTerceiros With {.Terceiro = "T'2", .Nome = "Rui Lda", .Morada = "Rua 1", .Pais = "PT", .NumContribuinte = "200000002"}, amb.Admin)
        Dim o = s.GetOneObj("T'2", amb.Admin)
        Assert.Equal({"Rui Lda", "Rua 1", "PT", "200000002"}, {o.Nome, o.Morada, o.Pais, o.NumContribuinte})
        Assert.Equal("R", amb.Motor.Base.OutrosTerceiros.Edita("T'2").TipoEntidade)
        Assert.Equal("Ana", s.GetOneObj("T1", amb.Admin).Nome)

        Ambiente.Executa("INSERT INTO OutrosTerceiros (Terceiro, Nome, Local, NumContrib) VALUES ('T1', 'Ana', 'Porto', '200000001'), ('T''2', 'Rui Lda', 'Faro', '200000002')")
        ' For this service GetOne takes a code rather than SQL, and it maps Local to Localidade.
        Assert.Equal({"Faro"}, Linhas(s.GetOne("T'2", amb.Admin), "Localidade"))
        Assert.Equal({"T1", "T'2"}, Linhas(s.GetAll(amb.Admin), "Terceiro"))
        Assert.Equal("Rui Lda", s.GetOneObjByNIF("200000002", amb.Admin).Nome)
        Assert.Null(s.GetOneObjByNIF("999999990", amb.Admin))

        ' Unknown codes on Edit and GetOneObj, and an empty Terceiro on Add, each throw exact
        ' messages.
        Assert.Equal("O Outro Terceiro não existe", Assert.Throws(Of Exception)(Sub() s.Edit(New MotorIIObj.OutrosTerceiros With {.Terceiro = "T9", .Nome = "X"}, amb.Admin)).Message)
        Assert.Equal("O Outro Terceiro não existe", Assert.Throws(Of Exception)(Function() s.GetOneObj("T9", amb.Admin)).Message)
        Assert.Equal("O campo Terceiro não está preenchido", Assert.Throws(Of Exception)(Sub() s.Add(New MotorIIObj.OutrosTerceiros With {.Nome = "X"}, amb.Admin)).Message)
        ' ana has no grants, so even GetAll is refused.
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Function() s.GetAll(Ambiente.Utilizador("ana"))).Message)
    End Sub

    Private Shared Function Ligacao(ByVal tipo As String, ByVal entidade As String, ByVal tipoAssoc As String, ByVal assoc As String) As MotorIIObj.EntidadesAssociadas
        ' Builds a link from the entity's type and code to the associated entity's type and code.
        Return New MotorIIObj.EntidadesAssociadas With {.TipoEntidade = tipo, .Entidade = entidade, .TipoEntidadeAssociada = tipoAssoc, .EntidadeAssociada = assoc}
    End Function

    <Fact>
    Public Sub EntidadesAssociadas_AddReturnsTrue_EditReplacesBothDirections_ReadsAndChecks()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of MotorIIServ.EntidadesAssociadas)()
        Dim ea = amb.Motor.Base.EntidadesAssociadas
        ' Add returns True, and a link and its reverse are added as separate rows.
        Assert.True(s.Add(Ligacao("C", "C1", "F", "F1"), amb.Admin))
        Assert.True(s.Add(Ligacao("F", "F1", "C", "C1"), amb.Admin))
        Assert.True(s.Add(Ligacao("C", "C2", "F", "F2"), amb.Admin))
        Assert.True(ea.Existe("C", "C1", "F", "F1"))

        ' Edit takes the existing link plus the new associated code and type: C1→F1 becomes C1→R7,
        ' the reverse F1→C1 is removed as well, and C2→F2 is untouched.
        s.Edit(Ligacao("C", "C1", "F", "F1"), "R7", "R", amb.Admin)
        Assert.False(ea.Existe("C", "C1", "F", "F1"))
        Assert.False(ea.Existe("F", "F1", "C", "C1"))
        Assert.True(ea.Existe("C", "C1", "R", "R7"))
        Assert.True(ea.Existe("C", "C2", "F", "F2"))
        ' The old link no longer exists, so editing it again throws.
        Assert.Equal("A Entidade Associada não existe", Assert.Throws(Of Exception)(Sub() s.Edit(Ligacao("C", "C1", "F", "F1"), "R8", "R", amb.Admin)).Message)
        Assert.Equal("O campo Nova Entidade não está preenchido", Assert.Throws(Of Exception)(Sub() s.Edit(Ligacao("C", "C1", "R", "R7"), "", "R", amb.Admin)).Message)
        Assert.Equal("O campo EntidadeAssociada não está preenchido", Assert.Throws(Of Exception)(Function() s.Add(New MotorIIObj.EntidadesAssociadas With {.TipoEntidade = "C", .Entidade = "C1", .TipoEntidadeAssociada = "F"}, amb.Admin)).Message)

        ' With "Criar" on Fornecedores only, a link starting from F is accepted, but one starting
        ' from C is refused and not written, so the check depends on the link's first entity type.
        Dim soFornecedores = Ambiente.Utilizador("ana", "Categorias de Informação", "Fornecedores", "Criar")
        Assert.True(s.Add(Ligacao("F", "F3", "C", "C3"), soFornecedores))
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Function() s.Add(Ligacao("C", "C3", "F", "F3"), soFornecedores)).Message)
        Assert.False(ea.Existe("C", "C3", "F", "F3"))
        ' Holding "Consultar" on Clientes and Fornecedores still does not allow GetAll, and the
        ' refusal message names "Funcionários".
        Assert.Contains("Funcionários", Assert.Throws(Of Exception)(Function() s.GetAll(Ambiente.Utilizador("rui", "Categorias de Informação", "Clientes", "Consultar",
                                                                                                                "Categorias de Informação", "Fornecedores", "Consultar"))).Message)

        Ambiente.Executa("INSERT INTO EntidadesAssociadas VALUES ('C', 'C1', 'R', 'R7'), ('R', 'R7', 'C', 'C1'), ('C', 'C2', 'F', 'F2')")
        Assert.Equal(3, s.GetAll(amb.Admin).Tables(0).Rows.Count)
        ' The R7→C1 row is excluded, so GetAllByEntidade("C1") matches only rows whose Entidade is
        ' C1.
        Assert.Equal({"R"}, Linhas(s.GetAllByEntidade("C1", amb.Admin), "TipoEntidadeAssociada"))
    End Sub

    Private Shared Function NovaConta(ByVal entidade As String, ByVal conta As String, ByVal porDefeito As Boolean) As MotorIIObj.Ellarix.ContaBancariaTerc
        ' Builds a client ("C") account whose IBAN is "PT50" followed by the account code, so each
        ' row can be recognised by its IBAN.
        Return New MotorIIObj.Ellarix.ContaBancariaTerc With {.TipoEntidade = "C", .Entidade = entidade, .Conta = conta, .Banco = "BCP", .IBAN = "PT50" & conta, .Default = porDefeito}
    End Function

    <Fact>
    Public Sub ContasBancariasTERC_DefaultClearsTheOtherClientAccounts_EditDeleteAndReads()
        Dim amb As New Ambiente
        Dim s = amb.Servico(Of ContasBancariasTERC.Ellarix)()
        Dim contas = amb.Motor.Base.ContasBancariasTerceiros
        ' Accounts the ERP already holds: two of client C1 (one default), one of supplier C1 and one of client C2.
        Ambiente.Executa("INSERT INTO ContasBancariasTERC (TipoEntidade, Entidade, Conta, Banco, IBAN, [Default]) VALUES " &
                         "('C', 'C1', 'A', 'BPI', 'PT50A', 1), ('C', 'C1', 'B', 'BPI', 'PT50B', 0), ('F', 'C1', 'A', 'CGD', 'PT50F', 1), ('C', 'C2', 'A', 'BPI', 'PT50C2', 1)")
        ' After these two adds, the SQL check finds only supplier C1's default row, while C2 keeps
        ' its default A because its N was added without the default flag.
        s.Add(NovaConta("C1", "N", True), amb.Admin)
        s.Add(NovaConta("C2", "N", False), amb.Admin)
        Assert.Equal("PT50N", contas.Edita("C", "C1", "N").IBAN)
        ' Lists the TipoEntidade of an entity's rows flagged as default, using the plain
        ' ContasBancariasTERC service with raw SQL.
        Dim padrao = Function(ent As String) Linhas(amb.Servico(Of ContasBancariasTERC)().GetAll("SELECT TipoEntidade FROM ContasBancariasTERC WHERE Entidade = '" & ent & "' AND [Default] = 'True'", amb.Admin), "TipoEntidade")
        Assert.Equal({"F"}, padrao("C1"))
        Assert.Equal({"C"}, padrao("C2"))

        Dim e = NovaConta("C2", "N", True)
        e.Banco = "CGD"
        s.Edit(e, amb.Admin)
        Assert.Equal({"CGD", "True"}, {contas.Edita("C", "C2", "N").Banco, CStr(contas.Edita("C", "C2", "N").Default)})
        ' Edit makes C2's N the default according to Edita, yet the SQL check now finds no default
        ' row for C2, so A has lost its flag.
        Assert.Empty(padrao("C2"))
        ' An account code unknown for the entity throws this exact text.
        Assert.Equal("Conta não encontrada!!!", Assert.Throws(Of Exception)(Sub() s.Edit(NovaConta("C2", "Z", False), amb.Admin)).Message)

        ' Delete takes the entity and account code but no type; it removes client C1's N and
        ' leaves C2's N.
        s.Delete("C1", "N", amb.Admin)
        Assert.False(contas.Existe("C", "C1", "N"))
        Assert.True(contas.Existe("C", "C2", "N"))

        ' GetOne needs the type as well, which tells client C1's accounts apart from supplier C1's
        ' account A.
        Assert.Equal({"PT50B"}, Linhas(s.GetOne("C1", "B", "C", amb.Admin), "IBAN"))
        Assert.Equal({"PT50F"}, Linhas(s.GetOne("C1", "A", "F", amb.Admin), "IBAN"))
        ' After the delete, GetAll("C1") lists only client C1's A and B, not supplier C1's A.
        Assert.Equal({"A", "B"}, Linhas(s.GetAll("C1", amb.Admin), "Conta"))
        ' "Visualizar" on Bancos is not enough to add an account, and nothing is written.
        Assert.Contains("não possui permissões", Assert.Throws(Of Exception)(Sub() s.Add(NovaConta("C1", "M", False), Ambiente.Utilizador("ana", "Categorias de Informação", "Bancos", "Visualizar"))).Message)
        Assert.False(contas.Existe("C", "C1", "M"))
    End Sub

End Class
