' Provides permission-checked access to exploration-unit and salesperson data for the company
' named in the caller's permission object. Every public method first calls
' Permissoes.ValidaUtilizador with a category, entity and action, and throws if it returns false.
' Reads build a connection string from p.Empresa, run SQL through SqlHelper.ExecuteDataset and
' return the DataSet. Salesperson writes go through MotorPRI.Vendas.Vendedores instead of SQL.
Imports System.Data.SqlClient

Public Class UnidadesExploracao
    Inherits GlobalConfig

    Public Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Tabelas do Utilizador", "TDU_UnidadesExploracao", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim _com As String

        Dim _connectionString As String = GetConnectionString(p.Empresa)

        ' The key goes in as a SQL parameter, and a Nothing key is sent as an empty string rather
        ' than as Nothing.
        _com = "select * from TDU_UnidadesExploracao where CDU_UE=@chave"

        'EXECUTAR QUERY
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _com, New SqlParameter("@chave", If(chave, String.Empty)))
    End Function


    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Tabelas do Utilizador", "TDU_UnidadesExploracao", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim _com As String

        Dim _connectionString As String = GetConnectionString(p.Empresa)

        ' String.Format has no placeholders here, so the text is unchanged and every row of the
        ' table is returned.
        _com = String.Format("select * from TDU_UnidadesExploracao")

        'EXECUTAR QUERY 
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _com)
    End Function


End Class

Public Class Vendedores
    Inherits GlobalConfig

    ''' <summary>
    ''' Saving is left to Actualiza with the object from getObj and an empty second argument, and it
    ''' runs only after both the permission and name checks pass.
    ''' </summary>
    Public Sub Add(obj As MotorIIObj.Vendedor, p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Vendedores", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' IsNullOrEmpty does not catch a name made only of spaces, so such a name is accepted.
        If String.IsNullOrEmpty(obj.Nome) Then
            Throw New Exception("O nome do Vendedor é obrigatório")
        End If

        MotorPRI.Vendas.Vendedores.Actualiza(obj.getObj, "")
    End Sub

    ''' <summary>
    ''' Edit needs the "Modificar" action, while Add needs "Criar".
    ''' </summary>
    Public Sub Edit(obj As MotorIIObj.Vendedor, p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Vendedores", "Modificar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If String.IsNullOrEmpty(obj.Nome) Then
            Throw New Exception("O nome do Vendedor é obrigatório")
        End If

        Dim vendedor As VndBE100.VndBEVendedor

        ' Edita loads the stored record by the key in obj.Vendedor, and Nothing means no record
        ' has that key.
        vendedor = MotorPRI.Vendas.Vendedores.Edita(obj.Vendedor)

        If vendedor Is Nothing Then
            Throw New Exception("O Vendedor não existe")
        End If

        ' Only the ten fields below are copied onto the loaded record, so every other field keeps
        ' its stored value when Actualiza saves it.
        vendedor.Vendedor = obj.Vendedor
        vendedor.Nome = obj.Nome
        vendedor.Morada = obj.Morada
        vendedor.Localidade = obj.Localidade
        vendedor.CodigoPostal = obj.CodigoPostal
        vendedor.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
        vendedor.Telefone = obj.Telefone
        vendedor.Fax = obj.Fax
        vendedor.Email = obj.Email
        vendedor.Telemovel = obj.Telemovel

        MotorPRI.Vendas.Vendedores.Actualiza(vendedor, "")
    End Sub

    ''' <summary>
    ''' Salesperson reads check the "Consultar" action, while the exploration-unit reads check
    ''' "Visualizar".
    ''' </summary>
    Public Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Vendedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim _com As String

        Dim _connectionString As String = GetConnectionString(p.Empresa)

        ' The result column named Vendedor holds CDU_Utilizador, not the key, because the key is
        ' matched against the Vendedor column and only CDU_Utilizador is selected.
        _com = "select CDU_Utilizador as Vendedor from TDU_Vendedores where Vendedor=@chave"

        'EXECUTAR QUERY 
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _com, New SqlParameter("@chave", If(chave, String.Empty)))
    End Function

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Vendedores", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim _com As String

        Dim _connectionString As String = GetConnectionString(p.Empresa)

        ' With no WHERE clause, the query returns CDU_Utilizador for every row of TDU_Vendedores.
        _com = String.Format("select CDU_Utilizador as Vendedor from TDU_Vendedores")

        'EXECUTAR QUERY 
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(_connectionString, CommandType.Text, _com)
    End Function
End Class
