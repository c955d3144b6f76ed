''' <summary>
''' Reads Categorias rows, either one by exact Categoria key or all of them, from p.Empresa's
''' database after the "Visualizar" check on "Categorias".
''' </summary>
Public Class Categorias
    Inherits GlobalConfig

    Public Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Categorias", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' A Nothing key becomes '' and quotes are doubled. A key with no match gives a DataSet
        ' whose table has no rows.
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select * from Categorias Where Categoria='{0}'", If(chave, "").Replace("'", "''")))
    End Function

    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Categorias", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select * from Categorias"))
    End Function

End Class
