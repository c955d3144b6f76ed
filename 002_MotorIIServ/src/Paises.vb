Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports MotorIIObj
Imports BasBE100

Public Class Paises
    Inherits GlobalConfig

    ''' <summary>
    ''' Needs the Criar right and a non-empty Pais and Descricao. When the code already exists, the
    ''' stored record is loaded, so its other fields survive; otherwise a new BasBEPais is used.
    ''' Only Pais and Descricao are set, which makes Add work both as insert and as update.
    ''' </summary>
    Public Overloads Sub Add(obj As Pais, p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Pais", "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If Len(obj.Pais) = 0 Then Throw New Exception("O campo Pais não está preenchido")
        If Len(obj.Descricao) = 0 Then Throw New Exception("A Descrição não está preenchida")

        Dim dup As BasBEPais
        dup = New BasBEPais
        If MotorPRI.Base.Paises.Existe(obj.Pais) = True Then dup = MotorPRI.Base.Paises.Edita(obj.Pais)

        dup.Pais = obj.Pais
        dup.Descricao = obj.Descricao

        MotorPRI.Base.Paises.Actualiza(dup, "")
    End Sub

    ''' <summary>
    ''' Checks the Apagar right on "Pais" and rejects an empty key before
    ''' MotorPRI.Base.Paises.Remove is called.
    ''' </summary>
    Public Overloads Sub Delete(chave As String, p As Permissao)

        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Pais", "Apagar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        If Len(chave) = 0 Then Throw New Exception("O campo Pais não está preenchido")
        MotorPRI.Base.Paises.Remove(chave)
    End Sub

    ''' <summary>
    ''' Obtem Determinado Pais 
    ''' </summary>
    ''' <param name="chave">Chave do Pais</param>
    ''' <returns>DataSet</returns> 
    Public Overloads Function GetOne(chave As String, p As MotorIIObj.Permissao) As DataSet

        ' The reads check the "Paises" entry, while Add and Delete check "Pais", so the two
        ' permission entries are separate. Descricao is aliased as PaisDescricao, so the columns
        ' returned are Pais and PaisDescricao.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Paises", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, "Select Pais, Descricao PaisDescricao from Paises Where Pais=@chave", New SqlParameter("@chave", If(chave, "")))

    End Function

    ''' <summary>
    ''' Obtem Todos os Paises
    ''' </summary>
    ''' <returns>DataSet</returns> 
    Public Overloads Function GetAll(p As MotorIIObj.Permissao) As DataSet

        ' Same right and alias as GetOne, with no filter, so every country is returned.
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Paises", "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, String.Format("Select Pais, Descricao PaisDescricao from Paises "))

    End Function

End Class
