Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj

''' <summary>
''' Reads integration data for sales documents from the company database selected by p.Empresa and
''' returns each result as a DataSet. It reads the V_7CloudVendas and V_7CloudVendasArtigos views
''' and the MapeamentoTransformacaoIntegracao table. One overload filters by CloudDocOrigID. Unlike
''' most other readers, these methods run without calling Permissoes.ValidaUtilizador.
''' </summary>
Public Class DocVendasIntegracao
    Inherits MotorIIServ.GlobalConfig

    Public Function GetAll(ByVal p As Permissao) As DataSet
        Dim query = String.Format("select * from V_7CloudVendas")

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query)
    End Function
    Public Function GetAllArtigos(ByVal p As Permissao) As DataSet
        Dim query = String.Format("select * from V_7CloudVendasArtigos")

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query)
    End Function
    ''' <summary>
    ''' The integer is formatted straight into the text, so DocOrigemId 42 gives "where
    ''' CloudDocOrigID=42".
    ''' </summary>
    Public Function GetAll(ByVal DocOrigemId As Integer, ByVal p As Permissao) As DataSet
        Dim query = String.Format("select * from V_7CloudVendas where CloudDocOrigID={0}", DocOrigemId)

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query)
    End Function

    Public Function GetAllTransformacoesDocs(ByVal p As Permissao) As DataSet
        Dim query = String.Format("select * from MapeamentoTransformacaoIntegracao")

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, query)
    End Function
End Class
