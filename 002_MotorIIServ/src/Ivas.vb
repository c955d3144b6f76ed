Imports MotorIIObj
Imports Microsoft.ApplicationBlocks.Data


Public Class Ivas
    Inherits GlobalConfig


    ''' <summary>
    ''' Returns the iva, descricao, taxa and motivoisencao columns for the matching code, after an
    ''' IVA "Consultar" check. A Nothing code is sent as "".
    ''' </summary>
    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "IVA", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "select iva, descricao, taxa, motivoisencao  from Iva Where Iva=@chave", New SqlClient.SqlParameter("@chave", If(chave, "")))
    End Function


    ''' <summary>
    ''' Returns the same four columns as GetOne for every row of Iva, behind the same permission
    ''' check.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "IVA", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("select iva, descricao, taxa, motivoisencao  from Iva "))
    End Function

End Class
