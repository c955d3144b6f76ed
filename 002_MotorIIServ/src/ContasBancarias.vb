Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports MotorIIObj

''' <summary>
''' Read access to bank accounts, guarded by the Consultar action on ContasBancarias.
''' </summary>
Public Class ContasBancarias
    Inherits GlobalConfig
    Public Function GetAll(ByVal banco As String, ByVal p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "ContasBancarias", "Consultar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' The user field cdu_UE is exposed as UnidadeExploracao and cdu_default as [Default]. A
        ' blank or null bank returns every account.
        Dim sql As String = String.Format("select conta,banco, descbanco,nib,cdu_UE as UnidadeExploracao,cdu_default as [Default] from ContasBancarias ")
        If Not String.IsNullOrEmpty(banco) Then
            sql &= String.Format(" where banco = '{0}'", Replace(banco, "'", "''"))
        End If
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

#Region "Classes"
    Public Class Ellarix
        Inherits ContasBancarias
        ''' <summary>
        ''' Finds the account flagged cdu_default=1 for a unit. Convert.ToString turns a missing row
        ''' or a NULL into an empty string, which then raises the error below. With several
        ''' defaults, only the first row returned is used.
        ''' </summary>
        Public Function GetContaDefault(ByVal UnidadeExploracao As String, ByVal p As Permissao) As String
            Dim sql As String = "select conta from ContasBancarias where cdu_ue ='" & Replace(UnidadeExploracao, "'", "''") & "' and cdu_default=1"
            Dim r As String = Convert.ToString(SqlHelper.ExecuteScalar(GetConnectionString(p.Empresa), CommandType.Text, sql))
            If r = "" Then Throw New Exception("A região " & UnidadeExploracao & " não tem conta bancária default definida!")
            Return r
        End Function
    End Class
#End Region
End Class
