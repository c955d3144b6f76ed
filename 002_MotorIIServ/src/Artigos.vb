''' <summary>
''' Reads and writes items (Artigo) through a base class and two nested variants, Ellarix and Flag.
''' The base class checks the user's right on "Artigo" with ValidaUtilizador, then either saves a
''' BasBEArtigo through MotorPRI.Base.Artigos.Actualiza or runs a SQL text on the database of
''' p.Empresa. Most nested methods build SQL from their filters, doubling single quotes in the
''' values, and pass it to the base GetOne or GetAll so the "Visualizar" check runs there. A few
''' nested methods check the right and query on their own. Flag also maps its own item object to and
''' from BasBEArtigo, and writes the EUR price record through ArtigosMoedas.Flag after the item is
''' saved.
''' </summary>
Public Class Artigos
    Inherits GlobalConfig

    ''' <summary>
    ''' Add and Edit both save through Actualiza and differ only in the right demanded: "Criar" here
    ''' and "Modificar" in Edit. A refused right throws before anything is written.
    ''' </summary>
    Public Sub Add(obj As BasBE100.BasBEArtigo, p As MotorIIObj.Permissao)
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Criar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.Base.Artigos.Actualiza(obj)
    End Sub

    Public Sub Edit(obj As BasBE100.BasBEArtigo, p As MotorIIObj.Permissao)
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Modificar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.Base.Artigos.Actualiza(obj)
    End Sub

    ''' <summary>
    ''' An empty or Nothing code throws. Otherwise Edita's result is returned as is, and
    ''' Flag.GetOneObj turns a Nothing result into the "O artigo não existe!" exception.
    ''' </summary>
    Public Function GetOneObj(artigo As String, p As MotorIIObj.Permissao) As BasBE100.BasBEArtigo
        If String.IsNullOrEmpty(artigo) Then Throw New Exception("O código do Artigo é obrigatório")
        Return MotorPRI.Base.Artigos.Edita(artigo)
    End Function

    ''' <summary>
    ''' Runs the caller's SQL text unchanged on p.Empresa's connection after the "Visualizar" check.
    ''' GetAll does the same, and the nested classes send their generated queries through one of the
    ''' two to get that check.
    ''' </summary>
    Public Function GetOne(Sql As String, p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, Sql)
    End Function

    Public Function GetAll(sql As String, p As MotorIIObj.Permissao) As DataSet
        If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    Public Function Existe(artigo As String) As Boolean
        Return MotorPRI.Base.Artigos.Existe(artigo)
    End Function
    Public Class Ellarix
        Inherits Artigos

        ''' <summary>
        ''' A Nothing code becomes '' and quotes are doubled, so O'X is sent as 'O''X'. The LEFT
        ''' JOIN keeps items with no TDU_Precos row, which get a NULL IvaIncluido. An item whose
        ''' TDU_Precos rows differ in CDU_IVAInc comes back once per distinct value, because GROUP
        ''' BY merges rows only when every listed column matches.
        ''' </summary>
        Public Overloads Function GetOne(codArtigo As String, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String
            ' The GROUP BY has to cover every selected column, including those
            ' GetPropertiesDecoratedValue produces from MotorIIObj.Ellarix.Artigo, or SQL Server
            ' rejects the query. A column added to that select list has to be added to the GROUP
            ' BY as well.
            strSQL = String.Format("select {0},Artigo.MovStock, TDU_Precos.CDU_IVAInc AS IvaIncluido, Artigo.CDU_SujAdia AS SujeitoAadiantamento,artigo.cdu_GestLoc as GestaoLocal from Artigo  LEFT JOIN TDU_Precos ON TDU_Precos.CDU_Artigo = Artigo.Artigo  where Artigo ='{1}' group by StkActual,PCMedio ,Modelo,SubFamilia,TratamentoSeries,Artigo.Artigo ,Descricao,UnidadeBase,IVA,TipoArtigo,Marca,Familia,ArmazemSugestao,Artigo.MovStock , TDU_Precos.CDU_IVAInc, Artigo.CDU_SujAdia,artigo.cdu_GestLoc  ", GetPropertiesDecoratedValue(GetType(MotorIIObj.Ellarix.Artigo)), If(codArtigo, "").Replace("'", "''"))
            Return MyBase.GetOne(strSQL, p)
        End Function

        ''' <summary>
        ''' Descricao and TipoArtigo always become LIKE '%value%' conditions. A Nothing or empty
        ''' value gives LIKE '%%', which matches any non-NULL value but drops rows where that column
        ''' is NULL. Familia adds a condition only when it has text.
        ''' </summary>
        Public Overloads Function GetAll(Descricao As String, Familia As String, TipoArtigo As String, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String
            strSQL = String.Format(" select StkActual, PCMedio AS PrecoCustoMedio, Modelo, SubFamilia, TratamentoSeries, Artigo.Artigo AS Artigo, Descricao, UnidadeBase, IVA, TipoArtigo, Marca, Familia, ArmazemSugestao AS Armazem,Artigo.MovStock, TDU_Precos.CDU_IVAInc AS IvaIncluido, Artigo.CDU_SujAdia as SujeitoAadiantamento,artigo.cdu_GestLoc as GestaoLocal from Artigo  LEFT JOIN TDU_Precos ON TDU_Precos.CDU_Artigo = Artigo.Artigo where descricao like '%" + If(Descricao, "").Replace("'", "''") + "%'  and tipoartigo like '%" + If(TipoArtigo, "").Replace("'", "''") + "%' ")
            If Familia.Length > 0 Then strSQL = strSQL + " and familia like '%" + Familia.Replace("'", "''") + "%'"
            ' Grouping is appended last, so any new filter has to be added before this line.
            strSQL = strSQL + " group by StkActual, PCMedio, Modelo, SubFamilia, TratamentoSeries, Artigo.Artigo, Descricao, UnidadeBase, IVA, TipoArtigo, Marca, Familia, ArmazemSugestao,Artigo.MovStock, TDU_Precos.CDU_IVAInc, Artigo.CDU_SujAdia,artigo.cdu_GestLoc"
            Return MyBase.GetAll(strSQL, p)
        End Function

        ''' <summary>
        ''' Unlike GetOne, the INNER JOIN leaves out items without a TDU_Precos row. Both filters
        ''' are optional and match exactly rather than with LIKE. With neither filter given, every
        ''' joined item is returned.
        ''' </summary>
        Public Overloads Function GetAllByArmazem(artigo As String, codigoArmazem As String, p As MotorIIObj.Permissao) As DataSet
            If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim strSql As String
            ' The 1=1 condition lets each optional filter be appended with a leading "and",
            ' whether or not another filter came before it.
            strSql = String.Format("select " + GetPropertiesDecoratedValue(GetType(MotorIIObj.Ellarix.Artigo)) + ", TDU_Precos.CDU_IVAInc AS IvaIncluido from artigo INNER JOIN TDU_Precos ON TDU_Precos.CDU_Artigo = Artigo.Artigo where 1=1  ")
            If Not String.IsNullOrEmpty(artigo) Then strSql = strSql + String.Format("and artigo = '{0}'", artigo.Replace("'", "''"))
            If Not String.IsNullOrEmpty(codigoArmazem) Then strSql = strSql + String.Format("and ArmazemSugestao ='{0}'", codigoArmazem.Replace("'", "''"))
            strSql = strSql + " GROUP BY Artigo.Artigo, Artigo.Descricao, Artigo.UnidadeBase, Artigo.Iva, Artigo.TipoArtigo, Artigo.STKActual, Artigo.PCMedio, Artigo.Marca, Artigo.Modelo, Artigo.Familia, Artigo.SubFamilia, Artigo.ArmazemSugestao, Artigo.TratamentoSeries, TDU_Precos.CDU_IVAInc"
            Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql)
        End Function

        ''' <summary>
        ''' Returns CDU_Preco from the first matching TDU_Precos row, or -1 when nothing matches, so
        ''' -1 means no price was found. BETWEEN includes both ends: with bands 1–10 and 10–20,
        ''' Quantidade 10 matches both, and a Data equal to CDU_DatFin still matches.
        ''' </summary>
        Public Function GetPrecoVenda(Artigo As String, UnidadeExploracao As String, TipoTerceiro As String, Quantidade As Double, Data As Date, p As MotorIIObj.Permissao) As Double
            If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim strSql As String
            ' The date and the quantity go as parameters, whatever the server's culture or date order.
            strSql = "SELECT CDU_Preco FROM TDU_Precos WHERE (CDU_TipTer = '" & If(TipoTerceiro, "").Replace("'", "''") & "') AND (CDU_Artigo = '" & If(Artigo, "").Replace("'", "''") & "') AND (@Data BETWEEN CDU_DatIni AND CDU_DatFin) AND (@Quantidade BETWEEN CDU_QtMin AND " & "   CDU_QtMax) "
            ' Without UnidadeExploracao, rows with any cdu_uniexp value can match.
            If Not String.IsNullOrEmpty(UnidadeExploracao) Then strSql += String.Format(" and cdu_uniexp = '{0}'", UnidadeExploracao.Replace("'", "''"))
            Dim DS As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql, New SqlClient.SqlParameter("@Data", Data), New SqlClient.SqlParameter("@Quantidade", Quantidade))
            If DS.Tables(0).Rows.Count > 0 Then
                Return DS.Tables(0).Rows(0).Item(0)
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Both filters are optional, and with neither every ArtigoNumSerie row is returned. This
        ''' method checks "Visualizar" itself and queries directly.
        ''' </summary>
        Public Function GetNumerosSerie(artigo As String, armazem As String, p As MotorIIObj.Permissao) As DataSet
            If Permissoes.ValidaUtilizador("Categorias de Informação", "Artigo", "Visualizar", p) = False Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            Dim strSql As String
            strSql = "SELECT Artigo, NumSerie, Armazem FROM   ArtigoNumSerie WHERE    1 =1  "
            If Not String.IsNullOrEmpty(artigo) Then strSql = strSql + String.Format(" and Artigo= '{0}'", artigo.Replace("'", "''"))
            If Not String.IsNullOrEmpty(armazem) Then strSql = strSql + String.Format(" and Armazem = '{0}'", armazem.Replace("'", "''"))
            Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, strSql)
        End Function

        ''' <summary>
        ''' Both arguments match partially: Armazem "A1" also matches "A10" and "XA1", and Nothing
        ''' or empty matches everything. The inner joins leave out ArtigoArmazem rows that have no
        ''' matching Artigo or Armazens row. The query goes through the base GetAll and its
        ''' "Visualizar" check.
        ''' </summary>
        Public Function GetStocksByArmazem(Artigo As String, Armazem As String, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String
            strSQL = "SELECT     ArtigoArmazem.Artigo, Artigo.Descricao AS DescrArtigo, ArtigoArmazem.Armazem, Armazens.Descricao, ArtigoArmazem.StkActual,ArtigoArmazem.PCMedio as PrecoCustoMedio FROM ArtigoArmazem INNER JOIN  Armazens ON ArtigoArmazem.Armazem = Armazens.Armazem INNER JOIN  Artigo ON ArtigoArmazem.Artigo = Artigo.Artigo WHERE     (ArtigoArmazem.Artigo LIKE '%" + If(Artigo, "").Replace("'", "''") + "%') AND (ArtigoArmazem.Armazem LIKE '%" + If(Armazem, "").Replace("'", "''") + "%') ORDER BY ArtigoArmazem.Artigo, ArtigoArmazem.Armazem"
            Return MyBase.GetAll(strSQL, p)
        End Function
    End Class
    Public Class Flag
        Inherits Artigos

        ''' <summary>
        ''' Artigo and Descricao are required. Empty optional fields get fixed values before saving,
        ''' for example IVA "00", UnidadeBase "UN" and Armazem "A1". Marca and Modelo change from
        ''' Nothing to "".
        ''' </summary>
        Public Overloads Sub Add(obj As MotorIIObj.Flag.Artigo, p As MotorIIObj.Permissao)

            If String.IsNullOrEmpty(obj.Artigo) Then Throw New Exception("O Artigo é obrigatório")
            If String.IsNullOrEmpty(obj.Descricao) Then Throw New Exception("A Descrição é obrigatória")
            If String.IsNullOrEmpty(obj.IVA) Then obj.IVA = "00"
            If String.IsNullOrEmpty(obj.UnidadeBase) Then obj.UnidadeBase = "UN"
            If String.IsNullOrEmpty(obj.TipoArtigo) Then obj.TipoArtigo = "1"
            If String.IsNullOrEmpty(obj.Armazem) Then obj.Armazem = "A1"
            If String.IsNullOrEmpty(obj.Familia) Then obj.Familia = "001"
            If String.IsNullOrEmpty(obj.SubFamilia) Then obj.SubFamilia = "001"
            If String.IsNullOrEmpty(obj.Marca) Then obj.Marca = ""
            If String.IsNullOrEmpty(obj.Modelo) Then obj.Modelo = ""

            ' The base Add checks "Criar" and saves the item first, so a refused right stops
            ' before any price record is created.
            MyBase.Add(obj.getObj(), p)

            ' The price record takes the item's unit after defaulting, so a blank unit gives a
            ' record for "UN". Its currency is always EUR.
            Dim objMoedas As New MotorIIObj.Flag.ArtigoMoeda
            objMoedas.Artigo = obj.Artigo
            objMoedas.Unidade = obj.UnidadeBase
            objMoedas.PVP1 = obj.PVP1
            objMoedas.PVP2 = obj.PVP2
            objMoedas.PVP3 = obj.PVP3
            objMoedas.PVP4 = obj.PVP4
            objMoedas.PVP5 = obj.PVP5
            objMoedas.PVP6 = obj.PVP6
            objMoedas.Moeda = "EUR"

            Dim SSPrecos As New ArtigosMoedas.Flag
            SSPrecos.MotorPRI = MotorPRI
            ' An exception here leaves the item already saved, without its price record.
            SSPrecos.Add(objMoedas, p)

        End Sub

        ''' <summary>
        ''' Only IVA and UnidadeBase get defaults. Other fields are copied as given, so an empty
        ''' Descricao or Familia overwrites the stored value. Fields the copy does not touch keep
        ''' what Edita loaded.
        ''' </summary>
        Public Overloads Sub Edit(obj As MotorIIObj.Flag.Artigo, p As MotorIIObj.Permissao)

            If String.IsNullOrEmpty(obj.IVA) Then obj.IVA = "00"
            If String.IsNullOrEmpty(obj.UnidadeBase) Then obj.UnidadeBase = "UN"

            Dim objArtigo As BasBE100.BasBEArtigo
            objArtigo = MotorPRI.Base.Artigos.Edita(obj.Artigo)
            If objArtigo Is Nothing Then Throw New Exception("O artigo não existe!")
            objArtigo.Artigo = obj.Artigo
            objArtigo.Descricao = obj.Descricao
            objArtigo.UnidadeBase = obj.UnidadeBase
            objArtigo.IVA = obj.IVA
            objArtigo.TipoArtigo = obj.TipoArtigo
            objArtigo.Marca = obj.Marca
            objArtigo.Familia = obj.Familia
            objArtigo.ArmazemSugestao = obj.Armazem
            objArtigo.SubFamilia = obj.SubFamilia
            objArtigo.Modelo = obj.Modelo
            objArtigo.SujeitoProRata = obj.SujeitoProRata
            objArtigo.PercIncidenciaIVA = obj.PercIncidenciaIVA
            objArtigo.PercIvaDedutivel = obj.PercIvaDedutivel
            objArtigo.Desconto = obj.Desconto
            objArtigo.Anulado = obj.Anulado
            objArtigo.CodBarras = obj.CodBarras
            objArtigo.DeduzIVA = obj.DeduzIva
            If obj.MovStock = True Then objArtigo.MovStock = "S" Else objArtigo.MovStock = "N"
            objArtigo.SujeitoProRata = obj.SujeitoProRata
            objArtigo.SujeitoDevolucao = obj.SujeitoDevolucao
            objArtigo.SujeitoEcotaxa = obj.SujeitoEcotaxa
            objArtigo.SujeitoProRata = obj.SujeitoProRata
            objArtigo.SujeitoRetencao = obj.SujeitoRetencao
            objArtigo.TrataDimensao = obj.TrataDimensao
            objArtigo.TrataLotes = obj.TrataLotes
            objArtigo.TrataNumerosSerie = obj.TrataNumerosSerie

            ' The base Edit checks "Modificar" and saves the item before any price is touched.
            MyBase.Edit(objArtigo, p)
            Dim objPVP As MotorIIObj.Flag.ArtigoMoeda
            Dim SSPrecos As New ArtigosMoedas.Flag
            SSPrecos.MotorPRI = MotorPRI
            ' ArtigosMoedas.Flag.GetOne reads the record for EUR and unit "UN" whatever
            ' UnidadeBase is, and returns Nothing when there is none.
            objPVP = SSPrecos.GetOne(objArtigo.Artigo, p)
            objPVP.PVP1 = obj.PVP1
            objPVP.PVP2 = obj.PVP2
            objPVP.PVP3 = obj.PVP3
            objPVP.PVP4 = obj.PVP4
            objPVP.PVP5 = obj.PVP5
            objPVP.PVP6 = obj.PVP6
            SSPrecos.Editar(objPVP, p)
        End Sub

        Public Overloads Function GetOneObj(artigo As String, p As MotorIIObj.Permissao) As MotorIIObj.Flag.Artigo
            Dim oArt As BasBE100.BasBEArtigo
            oArt = MyBase.GetOneObj(artigo, p)
            If oArt Is Nothing Then Throw New Exception("O artigo não existe!")
            Dim oFl As New MotorIIObj.Flag.Artigo
            oFl.Artigo = oArt.Artigo
            oFl.Descricao = oArt.Descricao
            oFl.UnidadeBase = oArt.UnidadeBase
            oFl.IVA = oArt.IVA
            oFl.TipoArtigo = oArt.TipoArtigo
            oFl.Marca = oArt.Marca
            oFl.Modelo = oArt.Modelo
            oFl.Familia = oArt.Familia
            oFl.SubFamilia = oArt.SubFamilia
            oFl.Armazem = oArt.ArmazemSugestao
            oFl.PercIncidenciaIVA = oArt.PercIncidenciaIVA
            oFl.PercIvaDedutivel = oArt.PercIvaDedutivel
            oFl.Desconto = oArt.Desconto
            oFl.Anulado = oArt.Anulado
            oFl.CodBarras = oArt.CodBarras
            oFl.DeduzIva = oArt.DeduzIVA

            ' Any MovStock value other than "S", including "N" and Nothing, maps to False.
            If oArt.MovStock = "S" Then oFl.MovStock = True Else oFl.MovStock = False
            oFl.SujeitoProRata = oArt.SujeitoProRata
            oFl.SujeitoDevolucao = oArt.SujeitoDevolucao
            oFl.SujeitoEcotaxa = oArt.SujeitoEcotaxa
            oFl.SujeitoProRata = oArt.SujeitoProRata
            oFl.SujeitoRetencao = oArt.SujeitoRetencao
            oFl.TrataDimensao = oArt.TrataDimensao
            oFl.TrataLotes = oArt.TrataLotes
            oFl.TrataNumerosSerie = oArt.TrataNumerosSerie

            Dim PVPS As BasBE100.BasBEArtigoMoeda
            ' Prices here are read for EUR and the item's own UnidadeBase, whereas Edit reads the
            ' "UN" record. The two reach the same record only when UnidadeBase is "UN".
            PVPS = MotorPRI.Base.ArtigosPrecos.Edita(oArt.Artigo, "EUR", oArt.UnidadeBase)
            oFl.PVP1 = PVPS.PVP1
            oFl.PVP2 = PVPS.PVP2
            oFl.PVP3 = PVPS.PVP3
            oFl.PVP4 = PVPS.PVP4
            oFl.PVP5 = PVPS.PVP5
            oFl.PVP6 = PVPS.PVP6

            Return oFl

        End Function

        ''' <summary>
        ''' Builds a WHERE clause only from the filters supplied. For example, Descricao "cabo"
        ''' with anulado False gives "descricao like '%cabo%' and artigoanulado=0". Every
        ''' query goes through the base GetAll and its "Visualizar" check. The INNER JOIN drops
        ''' items that have no ArtigoMoeda row.
        ''' </summary>
        Public Overloads Function GetAll(Descricao As String, Familia As String, anulado As Boolean?, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String
            strSQL = String.Format("Select {0} from Artigo  INNER JOIN ArtigoMoeda ON Artigo.Artigo = ArtigoMoeda.Artigo ", GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.Artigo)))
            ' With no filter at all, the query has no WHERE and returns every item that has an
            ' ArtigoMoeda row.
            If String.IsNullOrEmpty(Descricao) And String.IsNullOrEmpty(Familia) And anulado.HasValue = False Then
                ' This two-argument call binds to the inherited Artigos.GetAll(String, Permissao),
                ' which checks "Visualizar" and runs the text.
                Return GetAll(strSQL, p)
            Else
                strSQL += " where "
                If Not String.IsNullOrEmpty(Descricao) Then
                    strSQL = strSQL + " descricao like '%" + Descricao.Replace("'", "''") + "%'"
                    If Not String.IsNullOrEmpty(Familia) Then
                        strSQL = strSQL + " and  familia like '%" + Familia.Replace("'", "''") + "%'"
                    End If
                Else
                    If Not String.IsNullOrEmpty(Familia) Then
                        strSQL = strSQL + " familia like '%" + Familia.Replace("'", "''") + "%'"
                    End If
                End If
                If anulado.HasValue Then
                    ' An "and" is needed only when a text filter was written first. With anulado
                    ' as the only filter, the clause is just "where artigoanulado=1" or "where
                    ' artigoanulado=0".
                    If (Not String.IsNullOrEmpty(Descricao)) Or (Not String.IsNullOrEmpty(Familia)) Then strSQL += " and "
                    If anulado = True Then strSQL += "  artigoanulado=1" Else strSQL += "  artigoanulado=0"
                End If
                Return GetAll(strSQL, p)
            End If

        End Function

        ''' <summary>
        ''' A Nothing or empty code returns Nothing without querying or checking any right.
        ''' Otherwise the INV_ValoresActuaisStock rows for that exact code go through the base
        ''' GetAll.
        ''' </summary>
        Public Overloads Function GetStock(Artigo As String, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String = String.Format("SELECT [Artigo]  ,[Armazem]      ,[Localizacao]      ,[Lote]      ,[EstadoStock]      ,[Stock]      ,[DataStock],     [Bloqueado]  FROM [INV_ValoresActuaisStock] where Artigo ='{0}' ", If(Artigo, "").Replace("'", "''"))
            If Not String.IsNullOrEmpty(Artigo) Then
                Return GetAll(strSQL, p)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same pattern as GetStock, but it reads every ArtigoMoeda row for the item.
        ''' </summary>
        Public Overloads Function GetPrecos(Artigo As String, p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String = String.Format(" SELECT [Artigo]      ,[Moeda]      ,[PVP1]      ,[PVP2]      ,[PVP3]      ,[PVP4]      ,[PVP5]      ,[PVP6]      ,[Unidade]     FROM [dbo].[ArtigoMoeda]  where Artigo ='{0}' ", If(Artigo, "").Replace("'", "''"))
            If Not String.IsNullOrEmpty(Artigo) Then
                Return GetAll(strSQL, p)
            Else
                Return Nothing
            End If
        End Function

    End Class


End Class
