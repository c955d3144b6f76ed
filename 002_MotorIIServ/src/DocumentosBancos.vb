Imports TesBE100
Imports MotorIIObj
Imports AdmEngine100
Imports BasBE100
Imports StdPlatBS100
Imports Microsoft.ApplicationBlocks.Data


Public Class DocumentosBancos
    Inherits GlobalConfig

    ''' <summary>
    ''' Uses a parameterised query; a Nothing code is sent as an empty string.
    ''' </summary>
    Public Function getOne(ByVal Movim As String, ByVal p As Permissao) As DataSet
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     Movim, Descricao,tipoMV FROM         DocumentosBancos  WHERE     movim=@Movim", New SqlClient.SqlParameter("@Movim", If(Movim, "")))

    End Function

    Public Class Ellarix

        ''' <summary>
        ''' Returns only movements of type "C" with ModoRec equal to 1.
        ''' </summary>
        Public Function GetAll(ByVal p As Permissao) As DataSet
            Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "SELECT     Movim, Descricao FROM         DocumentosBancos  WHERE     TipoMv = 'C' AND ModoRec = 1")

        End Function

    End Class

End Class
