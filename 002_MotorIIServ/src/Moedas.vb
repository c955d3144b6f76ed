Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports BasBE100
Imports MotorIIObj

Public Class Moedas
    Inherits GlobalConfig
    ''' <summary>
    ''' After the Criar check, passes the business object built by obj.getObj straight to
    ''' MotorPRI.Base.Moedas.Actualiza. No existence check is made here, unlike Edit.
    ''' </summary>
    Public Sub Add(obj As Moeda, p As Permissao)
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Moedas", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        MotorPRI.Base.Moedas.Actualiza(obj.getObj, "")
    End Sub

    ''' <summary>
    ''' Loads the stored currency by its code and throws "A moeda não existe" when none is found. It
    ''' then overwrites only Moeda, Descricao and Simbolo, so every other stored field keeps its
    ''' current value.
    ''' </summary>
    Public Sub Edit(obj As Moeda, p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Moedas", "Modificar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim dup As BasBEMoeda
        dup = MotorPRI.Base.Moedas.Edita(obj.Moeda)

        If dup Is Nothing Then
            Throw New Exception("A moeda não existe")
        End If

        ' Moeda is set to the same code used for the lookup, so this edit cannot rename a
        ' currency.
        dup.Moeda = obj.Moeda
        dup.Descricao = obj.Descricao
        dup.Simbolo = obj.Simbolo

        MotorPRI.Base.Moedas.Actualiza(dup, "")
    End Sub


    ''' <summary>
    ''' Needs the Consultar right. The column list is built by GetPropertiesDecorated from the Moeda
    ''' type, and the key is sent as a parameter; a Nothing key is passed as an empty string.
    ''' </summary>
    Public Function GetOne(chave As String, p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Moedas", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sql As String = String.Format("select {0} from Moedas where Moeda=@chave", GetPropertiesDecorated(GetType(Moeda)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql, New SqlParameter("@chave", If(chave, "")))
    End Function

    ''' <summary>
    ''' Same right and column list as GetOne, without a filter, so every Moedas row is returned.
    ''' </summary>
    Public Function GetAll(p As Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Moedas", "Consultar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim sql As String = String.Format("select {0} from Moedas ", GetPropertiesDecorated(GetType(Moeda)))
        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

End Class
