Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads purchase document types from DocumentosCompra in p.Empresa's database. Every method
''' requires the "Consulta" action on DocumentosCompra in "Categorias de Informação" and throws
''' otherwise. Permissoes.PermissoesDocumentosCompra calls GetAll(p) for administrators and drops
''' its Descricao column.
''' </summary>
Public Class TipoDocumentosCompra
    Inherits MotorIIServ.GlobalConfig

    ''' <summary>
    ''' Returns every column of the document whose code equals chave; Nothing becomes an empty code.
    ''' </summary>
    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCompra", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from DocumentosCompra Where Documento=@Documento", New SqlParameter("@Documento", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCompra", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Returns exactly the two columns Documento and Descricao, which Permissoes relies on when
        ' it removes Descricao.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT Documento, Descricao " & _
                                " FROM  DocumentosCompra")
    End Function

    Public Function GetAll(ByVal unidadeExploracao As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosCompra", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' CDU_ue_cps_ar is exposed as ArmazemDefault. The CDU_UEDCmp filter is exact and is added
        ' only for a non-empty unidadeExploracao; otherwise all documents are returned.
        Dim query As String = "SELECT  Documento, Descricao,CDU_ue_cps_ar as ArmazemDefault " & _
                                " FROM  DocumentosCompra "

        If (String.IsNullOrEmpty(unidadeExploracao) = False) Then
            query = query & "WHERE CDU_UEDCmp = @UnidadeExploracao"
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@UnidadeExploracao", If(unidadeExploracao, String.Empty)))
    End Function
End Class
