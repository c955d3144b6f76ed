Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads rows from SeriesCCT in p.Empresa's database for current-account document types. Both
''' methods first require Visualizar on "Documentos de Conta Corrente" with the document type as the
''' attribute, so rights are checked per type. They add a WHERE clause only when a type is given.
''' </summary>
Public Class SeriesCCT
    Inherits MotorIIServ.GlobalConfig
    ''' <summary>
    ''' The permission check receives tipoDoc even when it is empty, so the attribute checked is
    ''' then empty.
    ''' </summary>
    Public Function GetOne(ByVal tipoDoc As String, ByVal Serie As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Conta Corrente", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String = "SELECT     TipoDoc, Serie, Descricao, Numerador, DataUltimoDocumento, DataInicial, DataFinal,config FROM " & _
                 " SeriesCCT"

        ' With an empty tipoDoc there is no WHERE at all, so Serie is ignored and every series of
        ' every type is returned. The parameters are still sent but go unused.
        If (String.IsNullOrEmpty(tipoDoc) = False) Then
            query = query & " WHERE TipoDoc = @TipoDoc and serie=@Serie"
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)), New SqlParameter("@Serie", If(Serie, String.Empty)))
    End Function
    Public Function GetAll(ByVal tipoDoc As String, ByVal p As Permissao) As DataSet
        If Not MotorIIServ.Permissoes.ValidaUtilizador("Documentos de Conta Corrente", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim query As String = "SELECT     TipoDoc, Serie, Descricao, Numerador, DataUltimoDocumento, DataInicial, DataFinal,config FROM " & _
                 " SeriesCCT"

        ' Empty tipoDoc returns all series; otherwise it returns only that type's series, whatever
        ' their Serie.
        If (String.IsNullOrEmpty(tipoDoc) = False) Then
            query = query & " WHERE TipoDoc = @TipoDoc"
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query, New SqlParameter("@TipoDoc", If(tipoDoc, String.Empty)))
    End Function
End Class
