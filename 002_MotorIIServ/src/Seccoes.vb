Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Returns the Seccao and Nome of every section in p.Empresa's database, with no permission check.
''' </summary>
Public Class Seccoes
    Inherits MotorIIServ.GlobalConfig
    Public Function GetAll(ByVal p As Permissao) As DataSet
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     Seccao, Nome FROM Seccoes")
    End Function
End Class
