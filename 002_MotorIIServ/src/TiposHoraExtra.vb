Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads overtime types from the HorasExtras table in p.Empresa's database. Both methods require
''' Consultar on HorasExtras in "Categorias de Informação" and return only the HorasExtra and
''' Descricao columns.
''' </summary>
Public Class TiposHoraExtra
    Inherits MotorIIServ.GlobalConfig

    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "HorasExtras", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Filters on an exact HorasExtra code; a Nothing chave becomes an empty code.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     HorasExtra, Descricao FROM         HorasExtras Where HorasExtra=@HorasExtra", New SqlParameter("@HorasExtra", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "HorasExtras", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Same two columns with no filter, so every overtime type is returned.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("SELECT     HorasExtra, Descricao FROM         HorasExtras "))
    End Function
End Class
