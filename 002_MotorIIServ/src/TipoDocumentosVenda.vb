Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads sales document types from DocumentosVenda in p.Empresa's database. Most overloads require
''' the "Consulta" action on DocumentosVenda in "Categorias de Informação", but GetAll(p) runs no
''' check. Permissoes.PermissoesDocumentosVenda uses GetAll(p) for administrators and drops its
''' Descricao column. The last overload selects by receivable or payable side, document type and the
''' Clientes and OutrosDevedores flags.
''' </summary>
Public Class TipoDocumentosVenda
    Inherits MotorIIServ.GlobalConfig

    Public Function GetOne(ByVal chave As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosVenda", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Returns every column of the document whose code equals chave.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select * from DocumentosVenda Where Documento=@Documento", New SqlParameter("@Documento", If(chave, String.Empty)))
    End Function

    Public Function GetAll(ByVal unidadeExploracao As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosVenda", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' CDU_ue_vnd_ar is exposed as ArmazemDefault, and the exact CDU_UEDVnd filter applies only
        ' for a non-empty unidadeExploracao.
        Dim query As String = "SELECT     Documento, Descricao,CDU_ue_vnd_ar as ArmazemDefault " & _
                               " FROM  DocumentosVenda "

        If (String.IsNullOrEmpty(unidadeExploracao) = False) Then
            query = query & "WHERE CDU_UEDVnd = @UnidadeExploracao"
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@UnidadeExploracao", If(unidadeExploracao, String.Empty)))
    End Function

    Public Function GetAll(ByVal p As Permissao) As DataSet
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT Documento,Descricao" & _
                                " FROM  DocumentosVenda")
    End Function

    ''' <summary>
    ''' Builds the PagarReceber, TipoDocumento, Clientes and OutrosDevedores filter from the
    ''' arguments before querying.
    ''' </summary>
    Public Function GetAll(ByVal p As Permissao, Natureza As String, TipoDocumento As String, Clientes As Boolean, OutrosDevedores As Boolean) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Categorias de Informação", "DocumentosVenda", "Consulta", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Only "C" maps to "R"; every other value, including Nothing, maps to "P".
        If Natureza = "C" Then
            Natureza = "R"
        Else
            Natureza = "P"
        End If
        Dim query As String
        Select Case TipoDocumento
            ' Only "F" is translated, to "4"; any other value is used as given.
            Case "F"
                TipoDocumento = "4"
        End Select
        ' Natureza "C", TipoDocumento "F", Clientes True and OutrosDevedores False give
        ' "PagarReceber='R' and TipoDocumento=@TipoDocumento and Clientes=1 and OutrosDevedores=0"
        ' with @TipoDocumento set to "4".
        query = String.Format("SELECT Documento, Descricao FROM DocumentosVenda WHERE PagarReceber='{0}' and TipoDocumento=@TipoDocumento and Clientes={1} and OutrosDevedores={2}", Natureza, IIf(Clientes, 1, 0), IIf(OutrosDevedores, 1, 0))

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDocumento", TipoDocumento))
    End Function
End Class
