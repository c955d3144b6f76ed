Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports MotorIIObj
Imports System.Configuration

''' <summary>
''' Base client service. Every write goes in two steps: first the client record is saved through
''' MotorPRI.Base.Clientes, then its accounting-account link is written as a row in CnfTabLigCBL
''' with Tabela=1 and Coluna=1, for the current accounting year and the plan named by the
''' PlanoDepreciacao app setting. The nested classes build their own objects and SQL, then call back
''' into these members.
''' </summary>
Public Class Clientes
    Inherits GlobalConfig

#Region "CrudFunctions"

    ''' <summary>
    ''' Checks the Criar permission before any change, so a refused user causes no write at all.
    ''' Blank currency, country, payment condition and payment mode get defaults. The client is
    ''' saved, and only then is its link row inserted. If the insert fails, the client saved by
    ''' Actualiza stays saved.
    ''' </summary>
    Public Sub Add(ByVal obj As BasBE100.BasBECliente, ByVal conta As String, ByVal p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"
        If String.IsNullOrEmpty(obj.Pais) Then obj.Pais = "PT"
        ' This runs after the country default above, so a blank country becomes PT and keeps its
        ' TipoMercado. Only an explicit other country, for example ES, forces TipoMercado "2".
        If obj.Pais <> "PT" Then obj.TipoMercado = "2"
        If String.IsNullOrEmpty(obj.CondPag) Then obj.CondPag = "1"
        If String.IsNullOrEmpty(obj.ModoPag) Then obj.ModoPag = "DEP"
        ' An unset Date has year 1, so it is replaced by the current time. Any real date from 1900
        ' onward is kept.
        If obj.DataCriacao.Year < 1900 Then obj.DataCriacao = Date.Now
        MotorPRI.Base.Clientes.Actualiza(obj)
        ' Client code and account have single quotes doubled before they are embedded, so a code
        ' such as O'NEIL is sent as O''NEIL. The plan value from configuration is embedded as
        ' read.
        executeCommandNonQuery(String.Format("INSERT INTO [CnfTabLigCBL] ([Tabela],[Ano],[Plano],[Entidade],[Coluna],[Conta])VALUES({0},{1},'{2}','{3}',{4},'{5}')", 1, GetAnoContabilistico(p), ConfigurationManager.AppSettings("PlanoDepreciacao"), Replace(obj.Cliente, "'", "''"), 1, Replace(conta, "'", "''")), p)
    End Sub
    ''' <summary>
    ''' Uses the same defaults as Add except the TipoMercado rule, which is not applied on edit. The
    ''' link row is changed by UPDATE rather than inserted.
    ''' </summary>
    Public Sub Edit(ByVal obj As BasBE100.BasBECliente, ByVal conta As String, ByVal p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Modificar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"
        If String.IsNullOrEmpty(obj.Pais) Then obj.Pais = "PT"
        If String.IsNullOrEmpty(obj.CondPag) Then obj.CondPag = "1"
        If String.IsNullOrEmpty(obj.ModoPag) Then obj.ModoPag = "DEP"
        If obj.DataCriacao.Year < 1900 Then obj.DataCriacao = Date.Now
        MotorPRI.Base.Clientes.Actualiza(obj)
        ' The row is matched on all five key columns. If no link row exists for this year and
        ' plan, the UPDATE affects nothing and no row is created.
        Dim sql As String = String.Format("Update [CnfTabLigCBL] set conta ='{5}' where [Tabela]='{0}'and [Ano]='{1}' and [Plano]='{2}' and [Entidade]= '{3}' and [Coluna]='{4}'", 1, GetAnoContabilistico(p), ConfigurationManager.AppSettings("PlanoDepreciacao"), Replace(obj.Cliente, "'", "''"), 1, Replace(conta, "'", "''"))
        executeCommandNonQuery(sql, p)
    End Sub
    ''' <summary>
    ''' Removes the client through MotorPRI.Base.Clientes only. This method issues no statement
    ''' against CnfTabLigCBL.
    ''' </summary>
    Public Sub Delete(ByVal obj As String, ByVal p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Anular", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.Base.Clientes.Remove(obj)
    End Sub
    ''' <summary>
    ''' Runs the caller-built SQL text as given against the company's connection. Only the
    ''' permission check happens here.
    ''' </summary>
    Public Function GetOne(ByVal sql As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function
    ''' <summary>
    ''' Identical in behaviour to GetOne. The two differ only in the permission action name they
    ''' share and in how callers use them.
    ''' </summary>
    Public Function GetAll(ByVal sql As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

#End Region

    Public Function Existe(ByVal cliente As String) As Boolean
        Return MotorPRI.Base.Clientes.Existe(cliente)
    End Function

    ''' <summary>
    ''' Reads the account linked to a client for the current accounting year and plan. It uses the
    ''' same Tabela=1 and Coluna=1 key as Add and Edit. When no row matches, ExecuteScalar yields
    ''' Nothing, which is returned as a Nothing string.
    ''' </summary>
    Public Function GetContaCBL(ByVal Cliente As String, ByVal p As Permissao) As String
        Dim PlanoDeprec As String = ConfigurationManager.AppSettings("PlanoDepreciacao")
        Dim sql As String = "SELECT Conta FROM CnfTabLigCBL WHERE (Ano =" & GetAnoContabilistico(p) & ") AND (Entidade = '" & Replace(Cliente, "'", "''") & "') AND (Coluna = 1) AND (Plano = '" & PlanoDeprec & "') AND (Tabela = 1)"
        Return SqlHelper.ExecuteScalar(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function
#Region "Classes"

    ''' <summary>
    ''' Client variant that derives the linked account from the market type instead of receiving it
    ''' from the caller.
    ''' </summary>
    Public Class Ellarix
        Inherits Clientes

#Region "Crud"
        ''' <summary>
        ''' Both TipoTerceiro and LocalOperacao must be non-empty, otherwise an exception is thrown
        ''' before anything is saved.
        ''' </summary>
        Overloads Sub Add(ByVal obj As MotorIIObj.Ellarix.Cliente, ByVal p As Permissao)
            If Len(obj.TipoTerceiro) = 0 Then
                Throw New Exception("O Tipo de terceiro não está preenchido")
            End If
            If Len(obj.LocalOperacao) = 0 Then
                Throw New Exception("O Local de Operacao não está preenchido")
            End If
            Dim conta As String = ""
            ' Maps market type to account: Externo to 2111, Intracomunitario to 2112, Nacional to
            ' 2113. Any other value leaves conta empty, and an empty account is then stored in the
            ' link row.
            Select Case obj.TipoMercado
                Case MotorIIObj._Cliente.enumTipoMercado.Externo
                    conta = "2111"
                Case MotorIIObj._Cliente.enumTipoMercado.Intracomunitario
                    conta = "2112"
                Case MotorIIObj._Cliente.enumTipoMercado.Nacional
                    conta = "2113"
            End Select
            MyBase.Add(obj.getObj, conta, p)
        End Sub
        ''' <summary>
        ''' Adds clients one by one in array order. An exception stops the loop, and clients already
        ''' added in earlier iterations are not undone here. An empty array does nothing.
        ''' </summary>
        Public Sub AddArr(ByVal obj() As MotorIIObj.Ellarix.Cliente, ByVal p As Permissao)
            For i As Integer = 0 To obj.Length - 1
                Add(obj(i), p)
            Next
        End Sub
        ''' <summary>
        ''' Loads the stored client and overwrites only the fields copied below, so fields not
        ''' listed keep their saved values. The permission check happens inside MyBase.Edit, after
        ''' this load.
        ''' </summary>
        Public Overloads Sub Edit(ByVal obj As MotorIIObj.Ellarix.Cliente, ByVal p As Permissao)
            If obj.TipoTerceiro = 0 Then Throw New Exception("O Tipo de terceiro não está preenchido")
            If Len(obj.LocalOperacao) = 0 Then Throw New Exception("O Local de Operacao não está preenchido")
            Dim o = MotorPRI.Base.Clientes.Edita(obj.Cliente)
            If o Is Nothing Then Throw New Exception("O cliente não existe")
            o.Nome = obj.Nome
            o.Morada = obj.Morada
            o.Localidade = obj.Localidade
            o.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
            o.CodigoPostal = obj.CodigoPostal
            o.Telefone = obj.Telefone
            o.Fax = obj.Fax
            o.NumContribuinte = obj.NumContribuinte
            o.Pais = obj.Pais
            o.ModoPag = obj.ModoPag
            o.CondPag = obj.CondPag
            o.Moeda = obj.Moeda
            o.TipoTerceiro = obj.TipoTerceiro
            o.PessoaSingular = CBool(obj.PessoaSingular)
            o.DataCriacao = obj.DataCriacao
            o.LocalOperacao = obj.LocalOperacao
            o.TipoMercado = obj.TipoMercado
            Dim conta As String = ""
            ' Same market-to-account mapping as Add, so changing the market type also moves the
            ' link row to the matching account.
            Select Case obj.TipoMercado
                Case MotorIIObj._Cliente.enumTipoMercado.Externo
                    conta = "2111"
                Case MotorIIObj._Cliente.enumTipoMercado.Intracomunitario
                    conta = "2112"
                Case MotorIIObj._Cliente.enumTipoMercado.Nacional
                    conta = "2113"
            End Select
            MyBase.Edit(o, conta, p)
        End Sub
        Public Overloads Sub Delete(ByVal obj As String, ByVal p As Permissao)
            MyBase.Delete(obj, p)
        End Sub
        ''' <summary>
        ''' The column list comes from GetPropertiesDecoratedValue for the Ellarix client type, plus
        ''' TipoCli exposed under the name TipoMercado.
        ''' </summary>
        Public Overloads Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
            Dim sql As String = String.Format("select {0},TipoCli  as TipoMercado From Clientes where cliente='{1}'", GetPropertiesDecoratedValue(GetType(MotorIIObj.Ellarix.Cliente)), Replace(chave, "'", "''"))
            Return MyBase.GetOne(sql, p)
        End Function
        Public Overloads Function GetAll(ByVal p As Permissao) As DataSet
            Dim sql As String = String.Format("Select {0},TipoCli  as TipoMercado from Clientes", GetPropertiesDecoratedValue(GetType(MotorIIObj.Ellarix.Cliente)))
            Return MyBase.GetAll(sql, p)
        End Function
        ''' <summary>
        ''' Checks permission itself because it queries directly instead of going through the base.
        ''' The inner join leaves out clients whose TipoTerceiro has no row in TipoTerceiros.
        ''' </summary>
        Public Function GetAllByTipoTerceiro(ByVal tipoTerceiro As String, ByVal p As Permissao) As DataSet
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim sql As String = String.Format("Select  Cliente, Nome, Fac_Mor AS Morada, Fac_Local AS localidade, Fac_Cp AS localidadecodigopostal, Fac_Cploc AS codigoPostal, Fac_Tel AS telefone, Fac_Fax AS fax, NumContrib AS numContribuinte, Pais, ModoPag, CondPag, Moeda, PessoaSingular, Clientes.TipoTerceiro from Clientes inner Join TipoTerceiros on TipoTerceiros.TipoTerceiro = Clientes.TipoTerceiro Where TipoTerceiros.TipoTerceiro ='{0}' ", Replace(tipoTerceiro, "'", "''"))
            Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
        End Function
#End Region

    End Class
    ''' <summary>
    ''' Client variant whose linked account is supplied by the caller in ContaCBL.
    ''' </summary>
    Public Class Flag
        Inherits Clientes

#Region "Crud"
        ''' <summary>
        ''' Only LocalOperacao is required here. The account is passed straight from obj.ContaCBL.
        ''' </summary>
        Overloads Sub Add(ByVal obj As MotorIIObj.Flag.Cliente, ByVal p As Permissao)
            If Len(obj.LocalOperacao) = 0 Then
                Throw New Exception("O Local de Operacao não está preenchido")
            End If
            MyBase.Add(obj.getObj, obj.ContaCBL, p)
        End Sub
        ''' <summary>
        ''' NomeFiscal is set from Nome, so the fiscal name always follows the display name after an
        ''' edit. The billing email is written to the user field CDU_EmailFaturacao.
        ''' </summary>
        Public Overloads Sub Edit(ByVal obj As MotorIIObj.Flag.Cliente, ByVal p As Permissao)
            Dim o = MotorPRI.Base.Clientes.Edita(obj.Cliente)
            If o Is Nothing Then Throw New Exception("O cliente não existe")
            o.Nome = obj.Nome
            o.NomeFiscal = obj.Nome
            o.Morada = obj.Morada
            o.Localidade = obj.Localidade
            o.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
            o.CodigoPostal = obj.CodigoPostal
            o.Telefone = obj.Telefone
            o.Fax = obj.Fax
            o.NumContribuinte = obj.NumContribuinte
            o.Pais = obj.Pais
            o.ModoPag = obj.ModoPag
            o.CondPag = obj.CondPag
            o.Moeda = obj.Moeda
            o.PessoaSingular = CBool(obj.PessoaSingular)
            o.DataCriacao = obj.DataCriacao
            o.LocalOperacao = obj.LocalOperacao
            o.Morada2 = obj.Morada2
            o.RegimeIvaReembolsos = obj.RegimeIvaReembolsos
            o.TipoMercado = obj.TipoMercado

            o.CamposUtil("CDU_EmailFaturacao").Valor = obj.EmailFaturacao
            MyBase.Edit(o, obj.ContaCBL, p)
        End Sub
        ''' <summary>
        ''' Each filter is wrapped in %…%, so an empty string matches any non-null value. Rows with
        ''' NULL in any of the three columns are excluded. Characters % and _ in the input still act
        ''' as LIKE wildcards.
        ''' </summary>
        Public Overloads Function GetAll(ByVal CodigoCli As String, ByVal NomeCli As String, ByVal NumContrib As String, ByVal p As Permissao) As DataSet
            Dim sql As String = String.Format("Select {0} from Clientes where cliente like '%" & Replace(CodigoCli, "'", "''") & "%' and nome like '%" & Replace(NomeCli, "'", "''") & "%' and numcontrib like '%" & Replace(NumContrib, "'", "''") & "%'", GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.Cliente)))
            Return MyBase.GetAll(sql, p)
        End Function
        ''' <summary>
        ''' Throws when the client does not exist. ContaCBL is filled by a separate query through
        ''' GetContaCBL.
        ''' </summary>
        Public Function GetOneObj(ByVal chave As String, ByVal p As Permissao) As MotorIIObj.Flag.Cliente
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim ClienteFlag As New MotorIIObj.Flag.Cliente
            Dim cli = MotorPRI.Base.Clientes.Edita(chave)
            If cli Is Nothing Then Throw New Exception("O cliente não existe")
            ClienteFlag.Cliente = cli.Cliente
            ClienteFlag.CodigoPostal = cli.CodigoPostal
            ClienteFlag.CondPag = cli.CondPag
            ClienteFlag.DataCriacao = cli.DataCriacao
            ClienteFlag.LimiteCredito = cli.Limitecredito
            ClienteFlag.Localidade = cli.Localidade
            ClienteFlag.LocalidadeCodigoPostal = cli.LocalidadeCodigoPostal
            ClienteFlag.LocalOperacao = cli.LocalOperacao
            ClienteFlag.Fax = cli.Fax
            ClienteFlag.ModoPag = cli.ModoPag
            ClienteFlag.Morada = cli.Morada
            ClienteFlag.Nome = cli.Nome
            ClienteFlag.NumContribuinte = cli.NumContribuinte
            ClienteFlag.Pais = cli.Pais
            ClienteFlag.Telefone = cli.Telefone
            ClienteFlag.Morada2 = cli.Morada2
            ClienteFlag.ContaCBL = GetContaCBL(ClienteFlag.Cliente, p)
            ClienteFlag.TipoMercado = cli.TipoMercado
            ClienteFlag.RegimeIvaReembolsos = cli.RegimeIvaReembolsos
            Return ClienteFlag
        End Function
        ''' <summary>
        ''' Looks up the client code by tax number, then loads the full record. If several clients
        ''' share the number, the first row of an unordered query is used. Returns Nothing when none
        ''' matches.
        ''' </summary>
        Public Function GetOneObjByNIF(ByVal numContrib As String, ByVal p As Permissao) As MotorIIObj.Flag.Cliente
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim ClienteFlag As New MotorIIObj.Flag.Cliente

            Dim Lista As StdBE100.StdBELista = MotorPRI.Consulta("SELECT Cliente FROM [dbo].[Clientes] where NumContrib='" & Replace(numContrib, "'", "''") & "'")
            Dim cli As BasBE100.BasBECliente

            If Not Lista.Vazia Then
                ' Positions the list on its first row before Valor(0) reads the client code.
                Lista.Inicio()
                cli = MotorPRI.Base.Clientes.Edita(Lista.Valor(0))
                If cli Is Nothing Then Return Nothing

                ClienteFlag.Cliente = cli.Cliente
                ClienteFlag.CodigoPostal = cli.CodigoPostal
                ClienteFlag.CondPag = cli.CondPag
                ClienteFlag.DataCriacao = cli.DataCriacao
                ClienteFlag.LimiteCredito = cli.Limitecredito
                ClienteFlag.Localidade = cli.Localidade
                ClienteFlag.LocalidadeCodigoPostal = cli.LocalidadeCodigoPostal
                ClienteFlag.LocalOperacao = cli.LocalOperacao
                ClienteFlag.Fax = cli.Fax
                ClienteFlag.ModoPag = cli.ModoPag
                ClienteFlag.Morada = cli.Morada
                ClienteFlag.Nome = cli.Nome
                ClienteFlag.NumContribuinte = cli.NumContribuinte
                ClienteFlag.Pais = cli.Pais
                ClienteFlag.Telefone = cli.Telefone
                ClienteFlag.Morada2 = cli.Morada2
                ClienteFlag.ContaCBL = GetContaCBL(ClienteFlag.Cliente, p)
                ClienteFlag.TipoMercado = cli.TipoMercado
                ClienteFlag.RegimeIvaReembolsos = cli.RegimeIvaReembolsos
                Return ClienteFlag
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Client variant carrying the direct-debit user fields CDU_AcordoDebDirecto,
    ''' CDU_ProcessarDebDirecto, CDU_NumAutorizacao and CDU_DataAutorizacao.
    ''' </summary>
    Public Class DebDirecto
        Inherits Clientes

#Region "Crud"
        ''' <summary>
        ''' Unlike Flag.GetOneObj, this returns Nothing rather than throwing when the client is
        ''' missing.
        ''' </summary>
        Public Function GetOneObj(ByVal cliente As String, ByVal p As Permissao) As MotorIIObj.DebDirecto.Cliente
            If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Clientes", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim DebDirectoObj As New MotorIIObj.DebDirecto.Cliente
            Dim cli = MotorPRI.Base.Clientes.Edita(cliente)

            If cli Is Nothing Then Return Nothing
            DebDirectoObj.Cliente = cli.Cliente
            DebDirectoObj.CodigoPostal = cli.CodigoPostal
            DebDirectoObj.CondPag = cli.CondPag
            DebDirectoObj.DataCriacao = cli.DataCriacao
            DebDirectoObj.Localidade = cli.Localidade
            DebDirectoObj.LocalidadeCodigoPostal = cli.LocalidadeCodigoPostal
            DebDirectoObj.LocalOperacao = cli.LocalOperacao
            DebDirectoObj.Fax = cli.Fax
            DebDirectoObj.ModoPag = cli.ModoPag
            DebDirectoObj.Morada = cli.Morada
            DebDirectoObj.Nome = cli.Nome
            DebDirectoObj.NumContribuinte = cli.NumContribuinte
            DebDirectoObj.Pais = cli.Pais
            DebDirectoObj.Telefone = cli.Telefone

            ' Each user field is copied only when it is not DBNull, so empty fields leave the
            ' object's default value in place.
            If Not IsDBNull(cli.CamposUtil("CDU_AcordoDebDirecto").Valor) Then DebDirectoObj.AcordoDebitoDirecto = cli.CamposUtil("CDU_AcordoDebDirecto").Valor
            If Not IsDBNull(cli.CamposUtil("CDU_ProcessarDebDirecto").Valor) Then DebDirectoObj.ProcessarDebDirecto = cli.CamposUtil("CDU_ProcessarDebDirecto").Valor
            If Not IsDBNull(cli.CamposUtil("CDU_NumAutorizacao").Valor) Then DebDirectoObj.NumAutorizacao = cli.CamposUtil("CDU_NumAutorizacao").Valor
            If Not IsDBNull(cli.CamposUtil("CDU_DataAutorizacao").Valor) Then DebDirectoObj.DataAutorizacao = cli.CamposUtil("CDU_DataAutorizacao").Valor
            Return DebDirectoObj
        End Function
        Public Overloads Function GetAll(ByVal filtroCliente As String, ByVal p As Permissao) As DataSet
            ' The "where 1=1" lets the optional filter be appended with a plain "and".
            Dim sql As String = String.Format("Select {0} from Clientes where 1=1 ", GetPropertiesDecoratedValue(GetType(MotorIIObj.DebDirecto.Cliente)))
            If Not String.IsNullOrEmpty(filtroCliente) Then
                sql &= String.Format(" and cliente like '%{0}%'", Replace(filtroCliente, "'", "''"))
            End If
            Return MyBase.GetAll(sql, p)
        End Function
        Public Function GetAllDebDirecto(ByVal filtroCliente As String, ByVal p As Permissao) As DataSet
            ' Only clients with both direct-debit flags stored as True are returned, with the same
            ' optional code filter as GetAll.
            Dim sql As String = String.Format("Select {0} from Clientes where CDU_AcordoDebDirecto='True' and CDU_ProcessarDebDirecto='True' ", GetPropertiesDecoratedValue(GetType(MotorIIObj.DebDirecto.Cliente)))
            If Not String.IsNullOrEmpty(filtroCliente) Then
                sql &= String.Format(" and cliente like '%{0}%'", Replace(filtroCliente, "'", "''"))
            End If
            Return MyBase.GetAll(sql, p)
        End Function

        ''' <summary>
        ''' Passing -1 for both numPage and pageSize returns all rows, optionally filtered. Any
        ''' other pair selects a 1-based page ordered by Cliente. For example, numPage=3 and
        ''' pageSize=20 gives RowNum from (3-1)*20+1=41 to 60. If only one of them is -1, the bounds
        ''' are computed anyway; numPage=-1 with pageSize=10 gives -19 to -10, which matches no
        ''' rows.
        ''' </summary>
        Public Function GetAllByPage(ByVal p As Permissao, ByVal numPage As Integer, ByVal pageSize As Integer, ByVal searchText As String) As DataSet
            Dim sql As String = ""
            If numPage = -1 And pageSize = -1 Then
                sql = String.Format("Select {0} from Clientes", GetPropertiesDecoratedValue(GetType(MotorIIObj.DebDirecto.Cliente)))
                If Not String.IsNullOrEmpty(searchText) Then
                    sql &= String.Format(" where cliente like '%{0}%' ", Replace(searchText, "'", "''"))
                End If

            Else
                sql = String.Format(" Select * From (SELECT ROW_NUMBER() OVER(ORDER BY Cliente) AS RowNum , {2}  FROM dbo.Clientes ) as t WHERE RowNum BETWEEN ({0} - 1) * {1} + 1 AND {0} * {1} ", numPage, pageSize, GetPropertiesDecoratedValue(GetType(MotorIIObj.DebDirecto.Cliente)))
                If Not String.IsNullOrEmpty(searchText) Then
                    ' The search filter sits inside the subquery, so rows are numbered after
                    ' filtering and pages contain only matching clients.
                    sql = String.Format(" Select * From (SELECT ROW_NUMBER() OVER(ORDER BY Cliente) AS RowNum , {2}  FROM dbo.Clientes Where cliente like '%{3}%' ) as t WHERE RowNum BETWEEN ({0} - 1) * {1} + 1 AND {0} * {1} ", numPage, pageSize, GetPropertiesDecoratedValue(GetType(MotorIIObj.DebDirecto.Cliente)), Replace(searchText, "'", "''"))
                End If

            End If
            Return MyBase.GetAll(sql, p)
        End Function

        ''' <summary>
        ''' The direct-debit fields are written into the user fields before saving.
        ''' </summary>
        Overloads Sub Edit(ByVal obj As MotorIIObj.DebDirecto.Cliente, ByVal p As Permissao)
            If Len(obj.LocalOperacao) = 0 Then
                Throw New Exception("O Local de Operacao não está preenchido")
            End If
            Dim o = MotorPRI.Base.Clientes.Edita(obj.Cliente)
            If o Is Nothing Then Throw New Exception("O cliente não existe")
            o.Nome = obj.Nome
            o.Morada = obj.Morada
            o.Localidade = obj.Localidade
            o.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
            o.CodigoPostal = obj.CodigoPostal
            o.Telefone = obj.Telefone
            o.Fax = obj.Fax
            o.NumContribuinte = obj.NumContribuinte
            o.Pais = obj.Pais
            o.ModoPag = obj.ModoPag
            o.CondPag = obj.CondPag
            o.Moeda = obj.Moeda
            o.PessoaSingular = CBool(obj.PessoaSingular)
            o.DataCriacao = obj.DataCriacao
            o.LocalOperacao = obj.LocalOperacao

            o.CamposUtil("CDU_AcordoDebDirecto").Valor = obj.AcordoDebitoDirecto
            o.CamposUtil("CDU_ProcessarDebDirecto").Valor = obj.ProcessarDebDirecto
            o.CamposUtil("CDU_NumAutorizacao").Valor = obj.NumAutorizacao
            o.CamposUtil("CDU_DataAutorizacao").Valor = obj.DataAutorizacao
            ' The current link is read back and passed unchanged, because the base Edit always
            ' rewrites the account column. This edit therefore keeps the existing account.
            Dim conta As String = GetContaCBL(obj.Cliente, p)
            MyBase.Edit(o, conta, p)
        End Sub

#End Region

    End Class

#End Region

End Class
