Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

Public Class LocaisOperacao
    Inherits GlobalConfig

    ''' <summary>
    ''' The column list is built by GetPropertiesDecorated from LocalOperacao, so the selected
    ''' columns follow that type's decorated properties. The key is sent as a parameter, and a
    ''' Nothing key becomes an empty string.
    ''' </summary>
    Public Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet
        Dim sql As String = String.Format("select  {0} From LocaisOperacao where Local = @chave", GetPropertiesDecorated(GetType(LocalOperacao)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlParameter("@chave", If(chave, "")))
    End Function

    ''' <summary>
    ''' Returns every LocaisOperacao row with the same column list as GetOne, using the connection
    ''' string of p.Empresa.
    ''' </summary>
    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet
        Dim sql As String = String.Format("select  {0} From LocaisOperacao ", GetPropertiesDecorated(GetType(LocalOperacao)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
