Imports MotorIIServ

''' <summary>Job 1: permissions, read from the system database through the SQL replacement.</summary>
Public Class PermissoesTests

    ''' <summary>
    ''' ValidaUtilizador is checked against a user whose profile is built by Ambiente.Utilizador,
    ''' against an unprivileged user, against the administrator and against an unauthenticated
    ''' permission.
    ''' </summary>
    <Fact>
    Public Sub ValidaUtilizador_GrantsOnlyWhatTheProfileHoldsAndAlwaysTheAdministrator()
        Dim amb As New Ambiente
        ' Ambiente.Utilizador takes the user code followed by entity, attribute and operation
        ' triples; ana gets "Criar" on Clientes and "---" on Artigo, and the returned permission
        ' is kept in p.
        Dim p = Ambiente.Utilizador("ana", "Categorias de Informação", "Clientes", "Criar",
                                    "Categorias de Informação", "Artigo", "---")
        Assert.True(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", p))
        ' Only the listed operation is granted: "Anular" on Clientes is refused although "Criar"
        ' on the same attribute is held.
        Assert.False(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Anular", p))
        ' The Artigo entry lists "---" rather than "Anular", yet the test expects "Anular" to
        ' pass, so that entry is not matched as a literal operation name.
        Assert.True(Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Anular", p))
        ' rui has no profile rows, so a Permissao built for him directly is refused.
        Assert.False(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", New MotorIIObj.Permissao("rui", Ambiente.Empresa, False)))
        ' amb.Admin passes even for an operation that no profile lists.
        Assert.True(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Anular", amb.Admin))
        ' A Permissao from the parameterless constructor makes ValidaUtilizador throw instead of
        ' returning False, and the message must mention "autenticado".
        Dim ex = Assert.Throws(Of Exception)(Function() Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", New MotorIIObj.Permissao()))
        Assert.Contains("autenticado", ex.Message)
        ' A row for every company brings in its own profile only, not ana's.
        Ambiente.ExecutaEm("Empre", "INSERT INTO Permissoes (Utilizador, Empresa, Perfil) VALUES ('eva', '***', 'leitura')")
        ' The profile row is tied to the test company through @p0, which is bound to
        ' Ambiente.Empresa.
        Ambiente.ExecutaEm("Empre", "INSERT INTO PermissoesVarPerfis (Perfil, Empresa, Entidade, Atributo, Operacao) VALUES ('leitura', @p0, 'Categorias de Informação', 'Clientes', 'Consultar')", Ambiente.Empresa)
        Dim eva As New MotorIIObj.Permissao("eva", Ambiente.Empresa, False)
        ' eva is granted only what her 'leitura' profile lists: "Consultar" passes and "Criar" is
        ' refused.
        Assert.True(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", eva))
        Assert.False(Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", eva))
    End Sub

    <Fact>
    Public Sub VerifyAdmin_ReadsTheAdministratorFlag()
        Dim amb As New Ambiente
        ' adm is written with Administrador = 1 through ExecutaEm("Empre"), which is where
        ' VerifyAdmin is expected to find the flag.
        Ambiente.ExecutaEm("Empre", "INSERT INTO Utilizadores (Codigo, Administrador) VALUES ('adm', 1)")
        Ambiente.Utilizador("ana")
        Assert.True(Permissoes.VerifyAdmin("adm"))
        ' A registered non-administrator and a code with no row both give False rather than an
        ' error.
        Assert.False(Permissoes.VerifyAdmin("ana"))
        Assert.False(Permissoes.VerifyAdmin("ninguem"))
    End Sub

    <Fact>
    Public Sub PermissoesDocumentos_UserGetsTheTypesHeMayView_AdministratorGetsAll()
        Dim amb As New Ambiente
        Ambiente.ExecutaEm("Empre", "INSERT INTO Utilizadores (Codigo, Administrador) VALUES ('adm', 1)")
        ' The document types go in through Executa, while adm goes in through ExecutaEm("Empre").
        Ambiente.Executa("INSERT INTO DocumentosVenda (Documento, Descricao) VALUES ('FA', 'Fatura'), ('NC', 'Nota de crédito')")
        Ambiente.Executa("INSERT INTO DocumentosCompra (Documento, Descricao) VALUES ('VFA', 'Fatura de fornecedor')")
        ' ana may "Visualizar" FA, may only "Criar" NC, and holds "---" on VFA.
        Dim p = Ambiente.Utilizador("ana", "Documentos de Venda", "FA", "Visualizar", "Documentos de Venda", "NC", "Criar",
                                    "Documentos de Compra", "VFA", "---")

        Dim vendas = Permissoes.PermissoesDocumentosVenda("ana", p)
        ' For a user, the result has one row per permitted type in an "Atributo" column; NC is
        ' left out because "Criar" is not "Visualizar".
        Assert.Equal({"FA"}, vendas.Rows.Cast(Of DataRow).Select(Function(r) r("Atributo").ToString()))
        Dim compras = Permissoes.PermissoesDocumentosCompra("ana", p)
        ' VFA is returned through its "---" entry, just as Artigo passed in the first test.
        Assert.Equal({"VFA"}, compras.Rows.Cast(Of DataRow).Select(Function(r) r("Atributo").ToString()))

        Dim todas = Permissoes.PermissoesDocumentosVenda("adm", amb.Admin)
        ' For an administrator the shape changes to a single "Documento" column that lists every
        ' sale document type, whatever the profile says.
        Assert.Equal({"Documento"}, todas.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The rows are sorted before comparing because their order is not asserted.
        Assert.Equal({"FA", "NC"}, todas.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).OrderBy(Function(x) x))
        Assert.Equal(1, Permissoes.PermissoesDocumentosCompra("adm", amb.Admin).Rows.Count)
    End Sub

End Class
