Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads item types from TiposArtigo in p.Empresa's database. Both methods require the "Consulta"
''' action on TiposArtigo in "Categorias de Informação". GetOne returns every column of the type
''' whose key equals chave, and GetAll returns only TipoArtigo and Descricao for all types.
''' </summary>
Public Class TipoArtigos
    Inherits MotorIIServ.GlobalConfig

    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "TiposArtigo", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' A Nothing chave becomes an empty string, which matches only an empty TipoArtigo key.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from TiposArtigo Where TipoArtigo=@TipoArtigo", New SqlParameter("@TipoArtigo", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "TiposArtigo", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select TipoArtigo,Descricao from TiposArtigo"))
    End Function
End Class
