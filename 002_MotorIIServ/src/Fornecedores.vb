Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration


Public Class Fornecedores
    Inherits GlobalConfig
    ''' <summary>
    ''' GetOne and GetAll each run the caller's SQL text exactly as given, after the same
    ''' "Consultar" check. The two differ only in name.
    ''' </summary>
    Public Function GetOne(ByVal sql As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    Public Function GetAll(ByVal sql As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    ''' <summary>
    ''' Checks "Criar" and fills defaults. It saves the supplier through the ERP engine, then
    ''' inserts a link row into CnfTabLigCBL. That row holds the current accounting year, the plan
    ''' from the PlanoDepreciacao setting, the supplier code and conta.
    ''' </summary>
    Public Sub Add(ByVal obj As BasBE100.BasBEFornecedor, ByVal conta As String, ByVal p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If


        ' The defaults are written into the caller's obj. A DataCriacao left at its default value
        ' (year 1) fails the 1900 test and becomes Now.
        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"
        If obj.DataCriacao.Year < 1900 Then obj.DataCriacao = Now

        If String.IsNullOrEmpty(obj.Pais) Then obj.Pais = "PT"

        If String.IsNullOrEmpty(obj.CondPag) Then obj.CondPag = "1"
        If String.IsNullOrEmpty(obj.ModoPag) Then obj.ModoPag = "DEP"

        MotorPRI.Base.Fornecedores.Actualiza(obj)

        Dim sql As String
        ' The format string has no {3} or {5}, so the obj.Fornecedor and conta arguments are
        ' ignored there. Those values go in through @Entidade and @Conta. GetAnoContabilistico
        ' opens and closes the platform to get the year.
        sql = String.Format("INSERT INTO [CnfTabLigCBL] ([Tabela],[Ano],[Plano],[Entidade],[Coluna],[Conta])VALUES({0},{1},'{2}',@Entidade,{4},@Conta)", 2, GetAnoContabilistico(p), System.Configuration.ConfigurationManager.AppSettings("PlanoDepreciacao"), obj.Fornecedor, 1, conta)
        ' A Nothing supplier code or account is sent as "".
        SqlHelper.ExecuteNonQuery(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlClient.SqlParameter("@Entidade", If(obj.Fornecedor, "")), New SqlClient.SqlParameter("@Conta", If(conta, "")))
    End Sub

    ''' <summary>
    ''' Applies the same defaults and save as Add, but updates Conta on the existing link row
    ''' instead of inserting one. If no row matches the supplier, year and plan, zero rows change
    ''' and no link row is created.
    ''' </summary>
    Public Sub Edit(ByVal obj As BasBE100.BasBEFornecedor, ByVal conta As String, ByVal p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Modificar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"
        If obj.DataCriacao.Year < 1900 Then obj.DataCriacao = Now

        If String.IsNullOrEmpty(obj.Pais) Then obj.Pais = "PT"

        If String.IsNullOrEmpty(obj.CondPag) Then obj.CondPag = "1"
        If String.IsNullOrEmpty(obj.ModoPag) Then obj.ModoPag = "DEP"

        MotorPRI.Base.Fornecedores.Actualiza(obj)

        Dim sql As String
        ' As in Add, the format arguments at index 3 and 5 are not used. The supplier code and
        ' account travel as parameters.
        sql = String.Format("Update [CnfTabLigCBL] set conta =@Conta where [Tabela]='{0}'and [Ano]='{1}' and [Plano]='{2}' and [Entidade]= @Entidade and [Coluna]='{4}'", 2, GetAnoContabilistico(p), System.Configuration.ConfigurationManager.AppSettings("PlanoDepreciacao"), obj.Fornecedor, 1, conta)
        SqlHelper.ExecuteNonQuery(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlClient.SqlParameter("@Entidade", If(obj.Fornecedor, "")), New SqlClient.SqlParameter("@Conta", If(conta, "")))
    End Sub

    ''' <summary>
    ''' Returns the ERP engine's supplier object for the code after a "Consultar" check, with no
    ''' extra mapping.
    ''' </summary>
    Public Function GetOneObj(ByVal codigoFornecedor As String, ByVal p As Permissao) As BasBE100.BasBEFornecedor
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return MotorPRI.Base.Fornecedores.Edita(codigoFornecedor)
    End Function

    ''' <summary>
    ''' Reads Conta from the link row for this code, current accounting year and plan, with Tabela 2
    ''' and Coluna 1, as written by Add. It runs no permission check. With no matching row,
    ''' ExecuteScalar yields Nothing, and so does this function.
    ''' </summary>
    Public Function GetContaCBL(ByVal Cliente As String, ByVal p As Permissao) As String
        Dim plano As String = ConfigurationManager.AppSettings("PlanoDepreciacao")
        Dim query As String = "SELECT Conta FROM CnfTabLigCBL WHERE (Ano =" & GetAnoContabilistico(p) & ") AND (Entidade = @Entidade) AND (Coluna = 1) AND (Plano = '" & plano & "') AND (Tabela = 2)"
        Return SqlHelper.ExecuteScalar(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlClient.SqlParameter("@Entidade", If(Cliente, "")))
    End Function

    ''' <summary>
    ''' Works with MotorIIObj.Flag.Fornecedor. It maps between that object and the ERP supplier
    ''' object, and uses the base Add, Edit and GetOneObj with the account fixed at "0".
    ''' </summary>
    Public Class Flag
        Inherits Fornecedores

        Public Overloads Function GetAll(ByVal p As Permissao) As DataSet
            Dim Sql As String
            ' The column list comes from the Description of each DecorationAttribute on
            ' Flag.Fornecedor's properties. For example, two decorated properties with
            ' descriptions "Fornecedor" and "Nome" give "Select Fornecedor,Nome from
            ' Fornecedores".
            Sql = String.Format("Select {0} from Fornecedores", GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.Fornecedor)))
            Return MyBase.GetAll(Sql, p)
        End Function

        ''' <summary>
        ''' Checks "Criar" here, and the base Add checks it again. LocalOperacao is required. A
        ''' DataCriacao before year 2000 becomes now, which is a stricter cutoff than the base's
        ''' 1900. The link row always gets account "0".
        ''' </summary>
        Public Overloads Sub Add(ByVal obj As MotorIIObj.Flag.Fornecedor, ByVal p As Permissao)
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If

            If Len(obj.LocalOperacao) = 0 Then Throw New Exception("O Local de Operacao não está preenchido")
            If obj.DataCriacao.Year < 2000 Then
                obj.DataCriacao = DateTime.Now
            End If
            Dim conta As String = "0"
            MyBase.Add(obj.getObj(), conta, p)
        End Sub

        ''' <summary>
        ''' Loads the stored supplier and copies fifteen fields onto it. Every other stored field,
        ''' TipoMercado included, keeps its loaded value. This method itself has no permission
        ''' check; the base Edit checks "Modificar" before saving.
        ''' </summary>
        Public Overloads Sub Edit(ByVal obj As MotorIIObj.Flag.Fornecedor, ByVal p As Permissao)
            If Len(obj.LocalOperacao) = 0 Then Throw New Exception("O Local de Operacao não está preenchido")
            If obj.DataCriacao.Year < 2000 Then
                obj.DataCriacao = DateTime.Now
            End If

            Dim objNew As BasBE100.BasBEFornecedor = MotorPRI.Base.Fornecedores.Edita(obj.Fornecedor)
            If objNew Is Nothing Then Throw New Exception("O Fornecedor não existe")

            objNew.Nome = obj.Nome
            objNew.Morada = obj.Morada
            objNew.Localidade = obj.Localidade
            objNew.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
            objNew.CodigoPostal = obj.CodigoPostal
            objNew.Telefone = obj.Telefone
            objNew.Fax = obj.Fax
            objNew.Pais = obj.Pais
            objNew.NumContribuinte = obj.NumContribuinte
            objNew.CondPag = obj.CondPag
            objNew.ModoPag = obj.ModoPag
            objNew.Moeda = obj.Moeda
            objNew.PessoaSingular = obj.PessoaSingular
            objNew.DataCriacao = obj.DataCriacao
            objNew.LocalOperacao = obj.LocalOperacao

            Dim conta As String = "0"
            ' The base Edit updates the existing link row's account to "0".
            MyBase.Edit(objNew, conta, p)
        End Sub


        ''' <summary>
        ''' The base GetOneObj checks "Consultar". A missing supplier throws here instead of
        ''' returning Nothing, unlike GetOneObjByNIF.
        ''' </summary>
        Public Overloads Function GetOneObj(ByVal codigoFornecedor As String, ByVal p As Permissao) As MotorIIObj.Flag.Fornecedor

            Dim resF As BasBE100.BasBEFornecedor
            resF = MyBase.GetOneObj(codigoFornecedor, p)

            If resF Is Nothing Then Throw New Exception("O Fornecedor não existe")
            Dim res As New MotorIIObj.Flag.Fornecedor
            With res
                .Fornecedor = resF.Fornecedor
                .Nome = resF.Nome
                .Morada = resF.Morada
                .Localidade = resF.Localidade
                .LocalidadeCodigoPostal = resF.LocalidadeCodigoPostal
                .CodigoPostal = resF.CodigoPostal
                .Telefone = resF.Telefone
                .Fax = resF.Fax
                .Pais = resF.Pais
                .NumContribuinte = resF.NumContribuinte
                .CondPag = resF.CondPag
                .ModoPag = resF.ModoPag
                .Moeda = resF.Moeda
                .PessoaSingular = resF.PessoaSingular
                .DataCriacao = resF.DataCriacao
                .LocalOperacao = resF.LocalOperacao
                .TipoMercado = resF.TipoMercado
                .DataCriacao = resF.DataCriacao
                If resF.PessoaSingular Then
                    .PessoaSingular = True
                Else
                    .PessoaSingular = False
                End If
                .Telefone = resF.Telefone
            End With


            Return res

        End Function

    End Class


    ''' <summary>
    ''' Belongs to Fornecedores itself, not Flag. Finds a supplier code by tax number and loads it
    ''' through the ERP engine. Returns Nothing when no row matches or Edita yields Nothing. Only
    ''' the first returned code is used if several suppliers share the number.
    ''' </summary>
    Public Function GetOneObjByNIF(ByVal numContrib As String, ByVal p As Permissao) As MotorIIObj.Flag.Fornecedor
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Fornecedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim obj As New MotorIIObj.Flag.Fornecedor
        ' Single quotes are doubled before the value is placed in the literal, so O'Neil becomes
        ' 'O''Neil'.
        Dim lista As StdBE100.StdBELista = MotorPRI.Consulta("SELECT Fornecedor FROM [dbo].[Fornecedores] where NumContrib='" & Replace(numContrib, "'", "''") & "'")

        If Not lista.Vazia() Then

            lista.Inicio()
            Dim fornecedor As BasBE100.BasBEFornecedor
            fornecedor = MotorPRI.Base.Fornecedores.Edita(lista.Valor(0))

            If fornecedor Is Nothing Then
                Return Nothing
            Else
                ' PessoaSingular is not copied here, so the result keeps the new object's default
                ' for it.
                With obj
                    .Fornecedor = fornecedor.Fornecedor
                    .CodigoPostal = fornecedor.CodigoPostal
                    .CondPag = fornecedor.CondPag
                    .DataCriacao = fornecedor.DataCriacao
                    .Localidade = fornecedor.Localidade
                    .LocalidadeCodigoPostal = fornecedor.LocalidadeCodigoPostal
                    .LocalOperacao = fornecedor.LocalOperacao
                    .Fax = fornecedor.Fax
                    .ModoPag = fornecedor.ModoPag
                    .Morada = fornecedor.Morada
                    .Nome = fornecedor.Nome
                    .NumContribuinte = fornecedor.NumContribuinte
                    .Pais = fornecedor.Pais
                    .Telefone = fornecedor.Telefone
                    .TipoMercado = fornecedor.TipoMercado
                End With
                Return obj
            End If
        Else
            Return Nothing
        End If
    End Function
End Class
