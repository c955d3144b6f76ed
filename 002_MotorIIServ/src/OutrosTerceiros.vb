Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj
Imports BasBE100


Public Class OutrosTerceiros
    Inherits GlobalConfig

    ''' <summary>
    ''' Adiciona ou altera um outroTerceiro
    ''' </summary>
    ''' <param name="obj">Objecto OutroTerceiro </param>  
    Public Overloads Sub Add(obj As MotorIIObj.OutrosTerceiros, p As Permissao)

        ' Needs the Criar right. Len of Nothing is 0, so both a missing and an empty Terceiro or
        ' Nome are rejected before anything is saved.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If Len(obj.Terceiro) = 0 Then Throw New Exception("O campo Terceiro não está preenchido")
        If Len(obj.Nome) = 0 Then Throw New Exception("O Nome não está preenchido")


        Dim terc As BasBEOutroTerceiro
        terc = obj.getObj()

        ' These three values are forced whatever the caller sent; Edit does not change them
        ' afterwards.
        terc.TipoEntidade = "R"
        terc.NaturezaTerceiro = "C"
        terc.Moeda = "EUR"

        ' The third party is saved first and the accounting-link row is inserted after it. If
        ' Actualiza throws, no link row is written; if the insert fails, the saved third party
        ' stays in place.
        MotorPRI.Base.OutrosTerceiros.Actualiza(terc)

        ' Writes a CnfTabLigCBL row for the current accounting year from GetAnoContabilistico,
        ' with Tabela 3, Plano 001, Coluna 1 and Conta 0. Terceiro has its quotes doubled: O'B
        ' becomes 'O''B'.
        executeCommandNonQuery(String.Format("INSERT INTO [CnfTabLigCBL] ([Tabela],[Ano],[Plano],[Entidade],[Coluna],[Conta])VALUES({0},{1},'{2}','{3}',{4},{5})", 3, GetAnoContabilistico(p), "001", Replace(obj.Terceiro, "'", "''"), 1, 0), p)

    End Sub


    ''' <summary>
    ''' Needs the Modificar right and the same non-empty Terceiro and Nome as Add. It loads the
    ''' stored record, throws when none is found, and copies nine name, address and contact fields.
    ''' Terceiro, TipoEntidade, NaturezaTerceiro and Moeda keep their stored values.
    ''' </summary>
    Public Overloads Sub Edit(obj As MotorIIObj.OutrosTerceiros, p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Modificar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If Len(obj.Terceiro) = 0 Then Throw New Exception("O campo Terceiro não está preenchido")
        If Len(obj.Nome) = 0 Then Throw New Exception("O Nome não está preenchido")

        Dim dup As BasBEOutroTerceiro
        dup = MotorPRI.Base.OutrosTerceiros.Edita(obj.Terceiro)

        If dup Is Nothing Then
            Throw New Exception("O Outro Terceiro não existe")
        End If

        dup.Nome = obj.Nome
        dup.Morada = obj.Morada
        dup.Localidade = obj.Localidade
        dup.LocalidadeCodigoPostal = obj.LocalidadeCodigoPostal
        dup.CodigoPostal = obj.CodigoPostal
        dup.Telefone = obj.Telefone
        dup.Fax = obj.Fax
        dup.Pais = obj.Pais
        dup.NumContribuinte = obj.NumContribuinte

        MotorPRI.Base.OutrosTerceiros.Actualiza(dup)

    End Sub

    ''' <summary>
    ''' Obtem Determinado Outro Terceiro
    ''' </summary>
    ''' <param name="chave">Chave do Outro Terceiro</param>
    ''' <returns>DataSet</returns> 
    Public Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet

        ' Needs the Consultar right. The columns come from GetPropertiesDecoratedValue on
        ' MotorIIObj.OutrosTerceiros, and the key is sent as a parameter.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sql As String = String.Format("SELECT  {0} from OutrosTerceiros where terceiro =@chave", GetPropertiesDecoratedValue(GetType(MotorIIObj.OutrosTerceiros)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlParameter("@chave", If(chave, "")))


    End Function


    ''' <summary>
    ''' Obtem Determinado Outro Terceiro
    ''' </summary>
    ''' <param name="chave">Chave do Outro Terceiro</param>
    ''' <returns>OutrosTerceiros</returns> 
    Public Function GetOneObj(chave As String, p As MotorIIObj.Permissao) As MotorIIObj.OutrosTerceiros

        ' Reads through MotorPRI.Base.OutrosTerceiros.Edita instead of SQL and copies the same ten
        ' fields into a new OutrosTerceiros. A missing key throws instead of returning Nothing.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim resultado As New MotorIIObj.OutrosTerceiros
        Dim outroTerceiro As BasBEOutroTerceiro
        outroTerceiro = MotorPRI.Base.OutrosTerceiros.Edita(chave)

        If outroTerceiro Is Nothing Then Throw New Exception("O Outro Terceiro não existe")

        resultado.Terceiro = outroTerceiro.Terceiro
        resultado.CodigoPostal = outroTerceiro.CodigoPostal
        resultado.Localidade = outroTerceiro.Localidade
        resultado.LocalidadeCodigoPostal = outroTerceiro.LocalidadeCodigoPostal
        resultado.Fax = outroTerceiro.Fax
        resultado.Morada = outroTerceiro.Morada
        resultado.Nome = outroTerceiro.Nome
        resultado.NumContribuinte = outroTerceiro.NumContribuinte
        resultado.Pais = outroTerceiro.Pais
        resultado.Telefone = outroTerceiro.Telefone

        Return resultado
    End Function

    ''' <summary>
    ''' Looks up Terceiro by NumContrib and then loads that record through Edita. Unlike GetOneObj,
    ''' it returns Nothing when no row matches or the record cannot be loaded. When several rows
    ''' share the number, the first row of the unordered result is used.
    ''' </summary>
    Public Function GetOneObjByNIF(ByVal numContrib As String, p As MotorIIObj.Permissao) As MotorIIObj.OutrosTerceiros

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim resultado As New MotorIIObj.OutrosTerceiros
        Dim outroTerceiro As BasBEOutroTerceiro
        Dim lista As StdBE100.StdBELista
        ' The number is embedded as a literal with quotes doubled, so O'1 is sent as 'O''1'.
        lista = MotorPRI.Consulta("SELECT Terceiro FROM [dbo].[OutrosTerceiros] where NumContrib='" & Replace(numContrib, "'", "''") & "'")
        If (lista.Vazia = False) Then
            ' Inicio moves to the first row, which Valor(0) then reads.
            lista.Inicio()
            outroTerceiro = MotorPRI.Base.OutrosTerceiros.Edita(lista.Valor(0))
            If (outroTerceiro Is Nothing) Then
                Return Nothing
            End If
            resultado.Terceiro = outroTerceiro.Terceiro
            resultado.CodigoPostal = outroTerceiro.CodigoPostal
            resultado.Localidade = outroTerceiro.Localidade
            resultado.LocalidadeCodigoPostal = outroTerceiro.LocalidadeCodigoPostal
            resultado.Fax = outroTerceiro.Fax
            resultado.Morada = outroTerceiro.Morada
            resultado.Nome = outroTerceiro.Nome
            resultado.NumContribuinte = outroTerceiro.NumContribuinte
            resultado.Pais = outroTerceiro.Pais
            resultado.Telefone = outroTerceiro.Telefone
        Else
            Return Nothing
        End If

        Return resultado
    End Function


    ''' <summary>
    ''' Obtem Todos os Outros Terceiros
    ''' </summary>
    ''' <returns>DataSet</returns> 
    Public Function GetAll(p As MotorIIObj.Permissao) As DataSet

        ' Same right and column list as GetOne, with no filter, so every OutrosTerceiros row is
        ' returned.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "OutrosTerceiros", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sql As String = String.Format("SELECT  {0} from OutrosTerceiros", GetPropertiesDecoratedValue(GetType(MotorIIObj.OutrosTerceiros)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)

    End Function

End Class
