Imports MotorIIObj
Imports StdPlatBS100
Imports StdBE100
Imports BasBE100
Imports ErpBS100
Imports CmpBE100
Imports VndBE100
Imports CblBE100
Imports RhpBE100
Imports TesBE100

''' <summary>
''' Service over the MotorPRI sales engine. Add prepares and saves an engine sales document, GetOne
''' and GetDocPdf read or print one, and the nested Flag class converts MotorIIObj.Flag objects to
''' and from the engine types.
''' </summary>
Public Class DocumentoVendas

    Inherits GlobalConfig

    ''' <summary>
    ''' Fills header defaults, then copies caller-supplied header values into a snapshot o.
    ''' PreencheDadosRelacionados then fills related data, after which the snapshot's non-empty
    ''' values are copied back so the caller's values win. Finally it mirrors billing fields,
    ''' updates the currency rate, computes totals, saves and computes retentions. There is no
    ''' permission check in this method.
    ''' </summary>
    Public Sub Add(ByVal obj As VndBE100.VndBEDocumentoVenda, ByVal objMovBancario As TesBE100.TesBEMovimentoBancario, ByVal p As Permissao)

        ' A zero exchange rate is treated as unset and becomes 1, which values the document
        ' one-to-one with the base currency. The string "1" is converted implicitly to the numeric
        ' property.
        If obj.Cambio = 0 Then
            obj.Cambio = "1"
        End If

        If obj.CambioMAlt = 0 Then
            obj.CambioMAlt = "1"
        End If

        If obj.CambioMBase = 0 Then
            obj.CambioMBase = "1"
        End If

        ' An empty entity type defaults to customer "C", an empty currency to "EUR" and an empty
        ' section to 1.
        If String.IsNullOrEmpty(obj.TipoEntidade) Then obj.TipoEntidade = "C"
        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"
        If String.IsNullOrEmpty(obj.Seccao) Then obj.Seccao = 1

        Dim o As New MotorIIObj._DocumentoVenda
        With o

            ' Dates are stored as short date strings, so the time part is lost before they are
            ' read back.
            .Data = obj.DataDoc.ToShortDateString
            .DataVencimento = obj.DataVenc.ToShortDateString
            .ModoPag = obj.ModoPag
            .DataVencimento = obj.DataVenc.ToShortDateString
            .CodPostal = obj.CodigoPostal
            .CodPostalLocalidade = obj.LocalidadeCodigoPostal
            .CondPag = obj.CondPag
            .Localidade = obj.Localidade
            .Morada = obj.Morada
            .Nome = obj.Nome
            .NumContribuinte = obj.NumContribuinte
            .DescEntidade = obj.DescEntidade

            ' Currency and rate are only captured for non-EUR documents. For EUR, o.Moeda stays
            ' empty and the later rate update is skipped.
            If obj.Moeda <> "EUR" Then
                .Moeda = obj.Moeda
                .Cambio = obj.Cambio
            End If

        End With

        ' The customer record is only used to supply Morada2 when the caller left it empty. A
        ' non-empty caller value is kept.
        Dim cliente As Object = MotorPRI.Base.Clientes.Edita(obj.Entidade)
        If Not IsDBNull(cliente) And Not cliente Is Nothing Then
            Dim cmorada As Object = cliente.Morada2
            If Not String.IsNullOrEmpty(cmorada) And String.IsNullOrEmpty(obj.Morada2) Then
                obj.Morada2 = cmorada
            End If
        End If

        ' Lines without a stock-movement flag default to "N".
        If obj.Linhas.Count > 0 Then
            For Each l As VndBELinhaDocumentoVenda In obj.Linhas
                If String.IsNullOrEmpty(l.MovStock) Then l.MovStock = "N"
            Next
        End If

        ' This can overwrite header fields with data from the entity, which is why the snapshot in
        ' o was taken first.
        Call MotorPRI.Vendas.Documentos.PreencheDadosRelacionados(obj)

        ' A year below 1900 means no due date was supplied. For example, a default Date of year 1
        ' becomes a short date with year 1. In that case the due date is computed from the
        ' document date and the customer's CondPag; otherwise the snapshot value is restored.
        If Year(o.DataVencimento) < 1900 Then
            obj.DataVenc = MotorPRI.Vendas.Documentos.CalculaDataVencimento(o.Data, MotorPRI.Base.Clientes.Edita(obj.Entidade).CondPag, 0, "", "")
        Else
            obj.DataVenc = o.DataVencimento
        End If

        obj.DataDoc = o.Data
        obj.ModoPag = o.ModoPag

        ' Reads the CondPagamentoEntidade app setting. If the setting is missing or not
        ' "true"/"false", TryParse leaves the flag False and the caller's CondPag is used.
        Dim useCondPagamentoCliente As Boolean = False
        Boolean.TryParse(System.Configuration.ConfigurationManager.AppSettings("CondPagamentoEntidade"), useCondPagamentoCliente)

        Dim CondPag As String

        If useCondPagamentoCliente Then
            CondPag = MotorPRI.Base.Clientes.Edita(obj.Entidade).CondPag
        Else
            CondPag = o.CondPag
        End If

        If Not String.IsNullOrEmpty(o.CodPostal) Then
            obj.CodigoPostal = o.CodPostal
        End If

        If Not String.IsNullOrEmpty(o.CodPostalLocalidade) Then
            obj.LocalidadeCodigoPostal = o.CodPostalLocalidade
        End If

        ' Only applies when the caller gave a CondPag. The header's CondPag is still assigned the
        ' chosen value unconditionally before saving, so that value overrides anything
        ' PreencheDadosRelacionados filled.
        If Not String.IsNullOrEmpty(o.CondPag) Then
            obj.CondPag = CondPag
        End If

        If Not String.IsNullOrEmpty(o.Localidade) Then
            obj.Localidade = o.Localidade
        End If

        If Not String.IsNullOrEmpty(o.Morada) Then
            obj.Morada = o.Morada
        End If

        If Not String.IsNullOrEmpty(o.Nome) Then
            obj.Nome = o.Nome
        End If

        If Not String.IsNullOrEmpty(o.DescEntidade) Then
            obj.DescEntidade = o.DescEntidade
        End If

        ' Billing ("Fac") fields are copied from the document's own address and entity, with
        ' entity type fixed to customer "C".
        obj.Morada2Fac = obj.Morada2
        obj.CodigoPostalFac = obj.CodigoPostal
        obj.LocalidadeCodigoPostalFac = obj.LocalidadeCodigoPostal
        obj.LocalidadeFac = obj.Localidade
        obj.MoradaFac = obj.Morada
        obj.NomeFac = obj.Nome
        obj.NumContribuinteFac = obj.NumContribuinte
        obj.EntidadeFac = obj.Entidade
        obj.TipoEntidadeFac = "C"

        obj.Utilizador = p.Utilizador

        ' For a foreign currency, the caller's rate is written into the currency master as both
        ' buy and sell rate. This changes shared data that other documents in that currency will
        ' use.
        If o.Moeda <> "" And o.Moeda <> "EUR" Then
            obj.Moeda = o.Moeda
            obj.Cambio = o.Cambio

            Dim ObjMoeda As BasBE100.BasBEMoeda = MotorPRI.Base.Moedas.Edita(obj.Moeda)
            If Not ObjMoeda Is Nothing Then
                ObjMoeda.Compra = obj.Cambio
                ObjMoeda.Venda = obj.Cambio
                MotorPRI.Base.Moedas.Actualiza(ObjMoeda, "")
            End If
        End If

        '**** ACTUALIZA O CABEÇALHO DO DOCUMENTO *******
        obj.CondPag = CondPag

        ' HoraDefinida is cleared and the document date reset to midnight, so only the day is
        ' stored.
        obj.HoraDefinida = False

        obj.DataDoc = New Date(obj.DataDoc.Year, obj.DataDoc.Month, obj.DataDoc.Day, 0, 0, 0)

        '****************************************************

        Call MotorPRI.Vendas.Documentos.CalculaValoresTotais(obj)
        ' Totals were computed just before saving so the stored document carries them. Retentions
        ' are computed only after the save.
        Call MotorPRI.Vendas.Documentos.Actualiza(obj)
        Call MotorPRI.Vendas.Documentos.CalculaRetencoes(obj, True)

    End Sub

    ''' <summary>
    ''' Throws unless the user may view documents of tipoDoc. It then loads the full engine document
    ''' from branch "000".
    ''' </summary>
    Public Function GetOne(ByVal tipoDoc As String, ByVal serie As String, ByVal numdoc As Integer, ByVal p As Permissao) As VndBE100.VndBEDocumentoVenda

        If Not Permissoes.ValidaUtilizador("Documentos de Venda", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        '*********** DADOS DO CABEÇALHO *****************************
        Return MotorPRI.Vendas.Documentos.Edita("000", tipoDoc, serie, numdoc)

    End Function

    ''' <summary>
    ''' Renders the document to a PDF in the PdfPath folder, reads the bytes, deletes the file and
    ''' flags the document as printed. PdfPath is concatenated directly with the file name, so it
    ''' must end with a path separator. For example, FA, serie A, number 12 gives "FA_A_12.pdf".
    ''' Each step is logged.
    ''' </summary>
    Public Function GetDocPdf(ByVal tipoDoc As String, ByVal numDoc As Integer, ByVal serie As String, ByVal numVia As Mapa.ViaDocumento, ByVal p As Permissao, ByVal exportToCrystal As Boolean) As Byte()

        Dim log As New Logs

        If Not Permissoes.ValidaUtilizador("Documentos de Venda", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim m As New Mapas
        m.MotorPRI = Me.MotorPRI
        Dim pdfName As Object = tipoDoc & "_" & serie & "_" & numDoc.ToString & ".pdf"

        log.InsereLog(tipoDoc & "_" & serie & "_" & numDoc.ToString & " - " & pdfName)

        m.DocToPdfVendas(numDoc, tipoDoc, serie, System.Configuration.ConfigurationManager.AppSettings("PdfPath"), numVia)

        log.InsereLog("m.DocToPdfVendas")

        Dim b As Byte() = Getfile(System.Configuration.ConfigurationManager.AppSettings("PdfPath") & pdfName)

        log.InsereLog("Dim b As Byte() = Getfile")

        IO.File.Delete(System.Configuration.ConfigurationManager.AppSettings("PdfPath") & pdfName)

        log.InsereLog("Delete file")

        ' Sets DocImp in cabecdocStatus for the matching CabecDoc row. Single quotes in tipoDoc
        ' and serie are doubled so they cannot end the SQL literal.
        executeCommandNonQuery(String.Format("update cabecdocStatus set DocImp = 'True' from cabecdocStatus inner join  cabecdoc  on id = idcabecdoc  where numDoc  = '{0}' and TipoDoc = '{1}' and Serie = '{2}'", numDoc, Replace(tipoDoc, "'", "''"), Replace(serie, "'", "''")), p)

        log.InsereLog("Update")

        Return b
    End Function

    ''' <summary>
    ''' Renders documents NumDocInicial to NumDocFinal into the single file at caminho, returns its
    ''' bytes and deletes the file.
    ''' </summary>
    Public Function CreateDocPdf(ByVal Cliente As String, ByVal TipoDoc As String, ByVal Serie As String, ByVal NumDocInicial As Integer, ByVal NumDocFinal As Integer, ByVal caminho As String, ByVal p As Permissao) As Byte()
        Dim m As New Mapas
        m.DocToPdfQuotasEllarix(NumDocInicial, NumDocFinal, TipoDoc, Serie, Mapa.ViaDocumento.Original, caminho, p)
        Dim b As Byte() = Getfile(caminho)
        IO.File.Delete(caminho)
        Return b
    End Function

    ''' <summary>
    ''' The parameter order differs from the engine call: NumDoc comes second here but is passed
    ''' last.
    ''' </summary>
    Public Function Existe(ByVal Filial As String, ByVal NumDoc As String, ByVal TipoDoc As String, ByVal Serie As String) As Boolean
        Return MotorPRI.Vendas.Documentos.Existe(Filial, TipoDoc, Serie, NumDoc)
    End Function

    ''' <summary>
    ''' "V" selects the sales module's series numbering.
    ''' </summary>
    Public Function ProximoNumDoc(ByVal tipodoc As String, ByVal Serie As String) As Integer
        Return MotorPRI.Base.Series.ProximoNumero("V", tipodoc, Serie, False)
    End Function


    ''' <summary>
    ''' Adapts MotorIIObj.Flag sales documents to the engine: Add validates and converts before
    ''' reusing the base Add, and GetOne maps an engine document back.
    ''' </summary>
    Public Class Flag

        Inherits MotorIIServ.DocumentoVendas

        ''' <summary>
        ''' Checks permission first, then rejects the document at the first missing required field.
        ''' It fills each line's warehouse with "A1" when empty, converts through getObj and saves
        ''' with no bank movement. It returns the NumDoc held by the input object after the save.
        ''' </summary>
        Public Overloads Function Add(ByVal obj As MotorIIObj.Flag.DocumentoVenda, ByVal p As Permissao) As Integer

            If Not Permissoes.ValidaUtilizador("Documentos de Venda", obj.Tipodoc, "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If

            If Len(obj.Tipodoc) = 0 Then Throw New Exception("O Tipo Documento não está preenchido.")
            If Len(obj.Serie) = 0 Then Throw New Exception("A série não está preenchida.")
            ' A year below 1900 is taken as an unset date.
            If obj.Data.Year < 1900 Then Throw New Exception("A Data não está preenchida.")
            If Len(obj.CondPag) = 0 Then Throw New Exception("A condição de Pagamento não está preenchida.")
            If Len(obj.ModoPag) = 0 Then Throw New Exception("O modo Pagamento não está preenchido.")
            If Len(obj.Entidade) = 0 Then Throw New Exception("O campo Entidade não está preechido.")
            ' Nothing and an empty array are checked separately because reading Length on Nothing
            ' would throw.
            If obj.Linhas Is Nothing Then Throw New Exception("O documento não possui linhas.")
            If obj.Linhas.Length = 0 Then Throw New Exception("O documento não possui linhas.")

            'for each
            For Each l As MotorIIObj.Flag.LinhaDocumentoVenda In obj.Linhas
                ' Changing l.Armazem alters the caller's line objects before conversion.
                If String.IsNullOrEmpty(l.Armazem) Then l.Armazem = "A1"
            Next

            Call Me.Add(obj.getObj(MotorPRI), Nothing, p)

            Return obj.NumDoc

        End Function

        ''' <summary>
        ''' Saves the documents one at a time in input order and returns their numbers in the same
        ''' order. An exception stops the loop, but documents already saved stay saved. An empty
        ''' array returns an empty list.
        ''' </summary>
        Public Function AddArr(ByVal obj As MotorIIObj.Flag.DocumentoVenda(), ByVal p As Permissao) As List(Of Integer)

            Dim l As New List(Of Integer)

            For i As Integer = 0 To obj.Length - 1
                l.Add(Me.Add(obj(i), p))
            Next

            Return l

        End Function

        ''' <summary>
        ''' Both dates are required; years before 2000 are rejected. Dates are formatted yyyy-MM-dd
        ''' and BETWEEN includes both ends. Cliente and tipoDoc only filter when non-empty. The
        ''' column list comes from GetPropertiesDecoratedValue for the Flag document type.
        ''' </summary>
        Public Function GetAllByCliente(ByVal cliente As String, ByVal tipoDoc As String, ByVal dataInicial As Date, ByVal dataFinal As Date, ByVal p As MotorIIObj.Permissao) As List(Of MotorIIObj.Flag.DocumentoVenda)
            Dim sSQL As String
            Dim rd As SqlClient.SqlDataReader

            If Not Permissoes.ValidaUtilizador("Documentos de Venda", tipoDoc, "Visualizar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If

            If dataInicial.Year < 2000 Then Throw New Exception("A dataInicial é obrigatória")
            If dataFinal.Year < 2000 Then Throw New Exception("A dataFinal é obrigatória")

            sSQL = String.Format("Select {0} from  CabecDoc where TipoEntidade='C' and data between '{1}' and '{2}' ", GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.DocumentoVenda)), dataInicial.ToString("yyyy-MM-dd"), dataFinal.ToString("yyyy-MM-dd"))

            If Not String.IsNullOrEmpty(cliente) Then sSQL = sSQL & String.Format(" and Entidade='{0}'", Replace(cliente, "'", "''"))
            If Not String.IsNullOrEmpty(tipoDoc) Then sSQL = sSQL & String.Format(" and tipoDoc = '{0}'", Replace(tipoDoc, "'", "''"))

            Dim l As New List(Of MotorIIObj.Flag.DocumentoVenda)
            Dim o As New MotorIIObj.Flag.DocumentoVenda

            rd = executeReader(sSQL, p)

            Try
                While rd.Read
                    With o
                        .Serie = rd("Serie").ToString
                        .NumDoc = rd("NumDoc").ToString
                        .Tipodoc = rd("Tipodoc").ToString
                    End With

                    ' Each row is reloaded in full through the Flag GetOne, which repeats the
                    ' permission check and reads the lines. A fresh object is then created so the
                    ' list entries stay distinct.
                    o = GetOne(o.Tipodoc, o.Serie, o.NumDoc, p)
                    l.Add(o)
                    o = New MotorIIObj.Flag.DocumentoVenda
                End While
            Finally
                ' Closing in Finally releases the reader even when a GetOne call throws.
                rd.Close()
            End Try

            Return l
        End Function

        ''' <summary>
        ''' Shadows hides the base GetOne for Flag callers while MyBase.GetOne still reaches it. The
        ''' engine line collection is 1-based and the result array 0-based. For example, 3 lines
        ''' fill l(0) to l(2); with 0 lines, l(-1) is an empty array.
        ''' </summary>
        Public Shadows Function GetOne(ByVal TipoDoc As String, ByVal Serie As String, ByVal NumDoc As Integer, ByVal p As Permissao) As MotorIIObj.Flag.DocumentoVenda

            Dim tObj As VndBE100.VndBEDocumentoVenda
            Dim tDoc As New MotorIIObj.Flag.DocumentoVenda

            tObj = MyBase.GetOne(TipoDoc, Serie, NumDoc, p)

            With tDoc
                .Tipodoc = tObj.Tipodoc
                .NumDoc = tObj.NumDoc
                .Data = tObj.DataDoc
                .Entidade = tObj.Entidade
                .CondPag = tObj.CondPag
                .ModoPag = tObj.ModoPag
                .Moeda = tObj.Moeda
                .Serie = tObj.Serie
                .Nome = tObj.Nome
                .Morada = tObj.Morada
                .Localidade = tObj.Localidade
                .CodPostal = tObj.CodigoPostal
                .CodPostalLocalidade = tObj.LocalidadeCodigoPostal
                .NumContribuinte = tObj.NumContribuinte
                .DataVencimento = tObj.DataVenc
                .Morada2 = tObj.Morada2
            End With

            Dim tLin1 As VndBE100.VndBELinhaDocumentoVenda
            Dim tLin As MotorIIObj.Flag.LinhaDocumentoVenda
            Dim j As Integer = tObj.Linhas.NumItens
            Dim l(j - 1) As MotorIIObj.Flag.LinhaDocumentoVenda

            For i As Integer = 1 To j
                tLin1 = tObj.Linhas.GetEdita(i)
                tLin = New MotorIIObj.Flag.LinhaDocumentoVenda
                With tLin
                    .Artigo = tLin1.Artigo
                    .Descricao = tLin1.Descricao
                    .CodIva = tLin1.CodIva
                    .Unidade = tLin1.Unidade
                    .Quantidade = tLin1.Quantidade
                    .PrecUnit = tLin1.PrecUnit
                    .Armazem = tLin1.Armazem
                End With
                l(i - 1) = tLin
            Next

            tDoc.Linhas = l
            Return tDoc
        End Function

    End Class

End Class
