Imports System.Data.SqlClient
''' <summary>
''' Reads rows from the Departamentos table in the requesting company's database, checking the
''' caller's "Visualizar" permission first and returning the results as a DataSet.
''' </summary>
Public Class Departamentos
    Inherits GlobalConfig

    ''' <summary>
    ''' A null key is sent as an empty string rather than DBNull.
    ''' </summary>
    Public Overloads Function GetOne(ByVal chave As String, ByVal p As MotorIIObj.Permissao) As DataSet
        ' The permission check runs before any database work, so a denied caller gets an exception
        ' and no query is sent.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Departamentos", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Dim sql As String = "Select * from Departamentos Where Departamento=@Departamento"
        ' The key is bound as a parameter rather than joined into the SQL text, and p.Empresa
        ' selects which company's connection string is used.
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlParameter("@Departamento", If(chave, "")))
    End Function

    ''' <summary>
    ''' Returns every column of every department.
    ''' </summary>
    Public Overloads Function GetAll(ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Departamentos", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' String.Format has no placeholders here, so the text is used exactly as written.
        Dim sql As String = String.Format("Select * from Departamentos ")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
