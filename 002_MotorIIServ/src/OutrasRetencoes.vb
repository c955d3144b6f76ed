Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj
Imports BasBE100
Imports CblBE100

Public Class OutrasRetencoes
    Inherits GlobalConfig

    ''' <summary>
    ''' Zalrodor variant: Add forwards to the base Add. GetOne and GetAll build SQL filtered to
    ''' tipoValor=1 and run it through the base raw-SQL GetOne and GetAll, which perform no
    ''' permission check.
    ''' </summary>
    Public Class Zalrodor
        Inherits OutrasRetencoes

        Public Overloads Sub Add(obj As MotorIIObj.Zalrodor.OutraRetencao, p As Permissao)
            MyBase.Add(obj, p)
        End Sub

        ''' <summary>
        ''' Obtem Determinada Outra Retenção
        ''' </summary>
        ''' <param name="entidade">Entidade da Retenção</param>
        ''' <param name="tipoEntidade">Tipo de Entidade da Retenção</param>
        ''' <returns>DataSet</returns> 
        Public Overloads Function GetOne(entidade As String, tipoEntidade As String, p As MotorIIObj.Permissao) As DataSet


            ' Entity and type are embedded as literals with single quotes doubled. Example: entity
            ' D'Ar becomes Entidade='D''Ar'.
            Dim sql As String = String.Format("Select TipoEntidade, entidade, valor, tipoValor, tipoRendimento,TipoEntidadeRetencao,EntidadeRetencao,PendenteAGerar from OutrasRetencoes where tipoValor=1 and Entidade='{0}' and tipoEntidade='{1}'", Replace(entidade, "'", "''"), Replace(tipoEntidade, "'", "''"))
            ' sql is a String, so this call resolves to the base GetOne(sql, p), which executes
            ' the text as given.
            Return GetOne(sql, p)
        End Function

        ''' <summary>
        ''' Obtem Todas as Outras Retenções
        ''' </summary>
        ''' <returns>DataSet</returns> 
        Public Overloads Function GetAll(p As MotorIIObj.Permissao) As DataSet

            Dim sql As String = String.Format("Select TipoEntidade, entidade, valor, tipoValor, tipoRendimento,TipoEntidadeRetencao,EntidadeRetencao,PendenteAGerar from OutrasRetencoes where tipoValor=1")
            Return GetAll(sql, p)
        End Function

    End Class

    ''' <summary>
    ''' Needs the Criar right, then checks that the other third party and the income type both
    ''' exist. It builds the retention with getObj750 and fills the retention entity and
    ''' pending-document settings from the income type. Any retention already stored for the same
    ''' type and entity is removed before the new one is saved.
    ''' </summary>
    Public Overloads Sub Add(obj As MotorIIObj.Zalrodor.OutraRetencao, p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrasRetencoes", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        ' Both lookups run before either check, and the income type is checked first, so when both
        ' are missing the error names the income type.
        Dim terc As BasBEOutroTerceiro = MotorPRI.Base.OutrosTerceiros.Edita(obj.Entidade)
        Dim tipRend As CblBETipoRendimento = MotorPRI.Contabilidade.TiposRendimento.Edita(obj.TipoRendimento)

        If tipRend Is Nothing Then
            Throw New Exception("O tipo de Rendimento é inexistente !")
        End If
        If terc Is Nothing Then
            Throw New Exception("O outro terceiro é inexistente !")
        End If


        ' C is rewritten to R before getObj750 and RemoveEntidade run, so both work with R.
        If (obj.TipoEntidade = "C") Then obj.TipoEntidade = "R"
        Dim outraRetencao As BasBEOutraRetencao = obj.getObj750
        ' The receiving-side entity is preferred, with the payment side as fallback. In VB,
        ' comparing a string with Nothing is also True for "", so an empty TipoEntidadeRec falls
        ' back too.
        outraRetencao.TipoEntidadeRetencao = tipRend.TipoEntidadeRec
        If (outraRetencao.TipoEntidadeRetencao = Nothing) Then outraRetencao.TipoEntidadeRetencao = tipRend.TipoEntidadePag
        outraRetencao.EntidadeRetencao = tipRend.EntidadeRec
        If (outraRetencao.EntidadeRetencao = Nothing) Then outraRetencao.EntidadeRetencao = tipRend.EntidadePag

        ' A third party of nature C takes the payment setting as PendenteAGerar and the receiving
        ' setting as the reversal; any other nature gets them swapped.
        If terc.NaturezaTerceiro = "C" Then
            outraRetencao.PendenteAGerar = tipRend.PendenteAGerarPag
            outraRetencao.PendenteAGerarEstorno = tipRend.PendenteAGerarRec
        Else
            outraRetencao.PendenteAGerar = tipRend.PendenteAGerarRec
            outraRetencao.PendenteAGerarEstorno = tipRend.PendenteAGerarPag
        End If

        outraRetencao.TipoPrazo = 2

        ' TipoValor is used as a condition: True stores 1 and False stores 0. Only rows with 1
        ' appear in the Zalrodor queries.
        outraRetencao.TipoValor = If(obj.TipoValor, 1, 0)

        ' Removing first, then calling Actualiza, makes Add replace the stored retention for this
        ' entity instead of adding beside it.
        MotorPRI.PagamentosRecebimentos.OutrasRetencoes.RemoveEntidade(obj.TipoEntidade, obj.Entidade)
        MotorPRI.PagamentosRecebimentos.OutrasRetencoes.Actualiza(outraRetencao)

    End Sub

    ''' <summary>
    ''' Obtem Determinado Outros Retencoes
    ''' </summary>
    ''' <param name="sql">query</param>
    ''' <returns>DataSet</returns> 
    Public Function GetOne(sql As String, p As MotorIIObj.Permissao) As DataSet
        ' Runs the caller's SQL text unchanged against the connection of p.Empresa; no permission
        ' check runs here.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)

    End Function


    ''' <summary>
    ''' Obtem Todas as Outras Retencoes
    ''' </summary>
    ''' <param name="sql">query</param>
    ''' <returns>DataSet</returns> 
    Public Function GetAll(sql As String, p As MotorIIObj.Permissao) As DataSet
        ' Same body as GetOne(sql, p); only the name differs.
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
