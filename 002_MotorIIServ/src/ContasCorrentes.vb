' Creates pending current-account documents on the platform and reads document history.
' Zalrodor.Add works in this order: it converts the incoming document, reads the entity's
' allocation keys for the current year, and reads the first line's rubric for its VAT code and
' ledger account. It then builds platform lines, splitting each one per cost centre when keys
' exist, adds withholdings when the third party requires them, and fills related data. Finally it
' saves through the base Add, which checks "Criar" permission for the document type. Flag builds
' history queries over customer sales documents. Its AddAnexo attaches an uploaded file to a
' pending document's history record through a second platform session and then deletes the file.
Imports System.Configuration
Public Class ContasCorrentes
    Inherits GlobalConfig

    Public Class Zalrodor
        Inherits ContasCorrentes

        ''' <summary>
        ''' When allocation keys exist for the entity in the current year, each incoming line
        ''' becomes one line per cost centre. Otherwise lines are copied one to one. The return
        ''' value is the number the saved document got.
        ''' </summary>
        Public Overloads Function Add(ByVal obj As MotorIIObj.Zalrodor.ContasCorrentes, ByVal p As MotorIIObj.Permissao, ByVal motor As ErpBS100.ErpBS) As Integer
            ' Starts empty and is filled only by the rubric lookups below. Its final value becomes
            ' the general ledger link on every line and newObj.ContaCBL.
            Dim contaRubrica As String = ""
            ' The year comes from the server clock. Both the CnfTabLigCBL query and the
            ' Reparticoes query filter on it.
            Dim ano As Integer = Date.Now.Year
            Dim cmdTabContas As String = "Select Conta FROM [dbo].[CnfTabLigCBL] where Tabela=3 and Coluna=1 and Ano=" + ano.ToString() + " and Entidade ='" & Replace(obj.Entidade, "'", "''") & "' "
            Dim ReaderTabContas As SqlClient.SqlDataReader = executeReader(cmdTabContas, p)

            Logs.InsereLog2(obj.TipoDoc + "_" + obj.Serie + "_" + obj.Entidade + " -  CnfTabLigCBL  " + contaRubrica)

            ReaderTabContas.Close()

            ' Each row gives one cost centre and its percentage. GetString and GetFloat throw on
            ' NULL values, and GetFloat also needs the column to be a real (single-precision)
            ' type.
            Dim cmdReparticoes As String = "Select  centrocusto, reparticao From Reparticoes Where ChvRep = '" & Replace(obj.Entidade, "'", "''") & "' AND Ano = " + ano.ToString()
            Dim ReaderRep As SqlClient.SqlDataReader = executeReader(cmdReparticoes, p)
            Dim lstReparticao As New List(Of MotorIIObj.ChavesReparticao)

            While ReaderRep.Read()
                Dim Reparticao As New MotorIIObj.ChavesReparticao
                Reparticao.CentroCusto = ReaderRep.GetString(0)
                Reparticao.Reparticao = ReaderRep.GetFloat(1)
                lstReparticao.Add(Reparticao)
            End While
            ReaderRep.Close()
            ' objOriginal keeps the incoming dates, NumDoc, currency and rate. These are written
            ' back onto newObj after PreencheDadosRelacionados, so whatever that call sets for
            ' these fields is replaced. Passing dates through ToShortDateString drops their time
            ' part.
            Dim newObj As CctBE100.CctBEPendente = obj.getObj()
            Dim objOriginal As New CctBE100.CctBEPendente

            objOriginal.DataIntroducao = newObj.DataIntroducao.ToShortDateString()
            objOriginal.DataDoc = newObj.DataDoc.ToShortDateString()
            objOriginal.DataVenc = newObj.DataVenc.ToShortDateString()
            objOriginal.NumDoc = newObj.NumDoc
            objOriginal.Moeda = newObj.Moeda
            objOriginal.Cambio = newObj.Cambio

            ' obj.ValorTotal becomes a working value. In the split branch it holds the current
            ' line's incidence, and in the one-to-one branch it is a running sum. Withholdings are
            ' computed from newObj.ValorTotal, not from this value.
            obj.ValorTotal = 0
            newObj.TipoEntidade = obj.TipoEntidade
            newObj.TipoEntidadeComercial = newObj.TipoEntidade
            newObj.EntidadeComercial = obj.Entidade

            ' A non-EUR document takes its currency and rate from the input. For EUR, all three
            ' rates are forced to 1 and Moeda keeps whatever getObj set.
            If obj.Moeda <> "EUR" Then
                newObj.Moeda = obj.Moeda
                newObj.Cambio = obj.Cambio
            Else
                newObj.Cambio = 1
                newObj.CambioMAlt = 1
                newObj.CambioMBase = 1
            End If

            newObj.Modulo = "M"

            ' Only entity type "F" gives "CCF"; every other type, including an empty one, gives
            ' "CCT".
            If newObj.TipoEntidade = "F" Then
                newObj.TipoConta = "CCF"
            Else
                newObj.TipoConta = "CCT"
            End If

            ' AddAnexo looks pending documents up with this same "000" launch type.
            newObj.TipoLancamento = "000"
            newObj.Estado = "PEN"

            Logs.InsereLog2(obj.TipoDoc + "_" + obj.Serie + "_" + obj.Entidade + " -  antesRubrica  ")

            ' The rubric of the first line alone decides the VAT code and account used for every
            ' line. Later code reads only Vazia and Valor(0), the Rubrica column, from this list.
            Dim motorBaseRubrica As StdBE100.StdBELista = MotorPRI.Consulta("select Rubrica, Iva from dbo.RubricasCCT where Rubrica ='" + Replace(obj.Linhas(0).Rubrica, "'", "''") + "'")
            motorBaseRubrica.Inicio()

            Dim iva As String = ""
            Dim consultaRubrica As String = "select Rubrica, Iva, ContaCBL from dbo.RubricasCCT where Rubrica ='" + Replace(obj.Linhas(0).Rubrica, "'", "''") + "'"
            Dim ReaderRubrica As SqlClient.SqlDataReader = executeReader(consultaRubrica, p)

            ' The last row wins. With no row, iva stays empty and contaRubrica stays as it was.
            ' GetString throws on a NULL Iva or ContaCBL.
            Try
                While ReaderRubrica.Read()
                    iva = ReaderRubrica.GetString(1)
                    contaRubrica = ReaderRubrica.GetString(2)
                End While
            Finally
                ReaderRubrica.Close()
            End Try

            ' Each incoming line produces either one platform line per allocation key or a single
            ' copied line.
            For i As Integer = 0 To obj.Linhas.Length - 1
                Dim newLn As CctBE100.CctBELinhaPendente = obj.Linhas(i).getObj
                ' Example: incidence 200 with keys of 60 and 40 gives two lines with totals 120
                ' and 80, each linked to its own cost centre.
                If lstReparticao.Count > 0 Then
                    obj.ValorTotal = obj.Linhas(i).Incidencia
                    For repLin As Integer = 0 To lstReparticao.Count - 1
                        Dim rep As Double = lstReparticao.Item(repLin).Reparticao
                        Dim ctoRep As String = lstReparticao.Item(repLin).CentroCusto
                        Dim newLin As CctBE100.CctBELinhaPendente
                        Dim valorTotalLin As Object

                        valorTotalLin = obj.ValorTotal * rep / 100
                        ' Every key's line starts as a clone of the converted incoming line and
                        ' then gets its own centre, total, VAT and accounts.
                        newLin = newLn.Clone

                        newLin.CBLContaLigacaoCentrosCusto = ctoRep
                        newLin.Total = valorTotalLin

                        Dim alicIva As Double

                        ' With rubric code "ND", the line carries no VAT and the whole share
                        ' becomes incidence.
                        If iva = "ND" Then
                            newLin.CodIva = "ND"
                            newLin.ValorIva = 0
                            newLin.Incidencia = valorTotalLin
                        Else
                            ' When the line's VAT code differs from the rubric's, a rubric whose
                            ' code contains both the first rubric and this code is used. Its
                            ' non-empty ContaCBL replaces contaRubrica for this line, for later
                            ' lines and for newObj.ContaCBL.
                            If iva <> obj.Linhas(i).CodIva Then

                                consultaRubrica = ""
                                ' The pattern puts the first rubric before the line's VAT code,
                                ' for example rubric R1 and code 23 give '%R1%23%'. When several
                                ' rows match, the last one read sets consultaRubrica. Clearing
                                ' consultaRubrica first keeps a previous line's match from
                                ' renaming this line.
                                Dim cmdRubricaIva As String = "select Rubrica, ContaCBL from dbo.RubricasCCT where Rubrica like '%" + Replace(obj.Linhas(0).Rubrica, "'", "''") + "%" + Replace(obj.Linhas(i).CodIva, "'", "''") + "%'"
                                Dim ReaderRubricaIva As SqlClient.SqlDataReader = executeReader(cmdRubricaIva, p)
                                While ReaderRubricaIva.Read()
                                    consultaRubrica = ReaderRubricaIva.GetString(0)
                                    If Not ReaderRubricaIva.IsDBNull(1) AndAlso ReaderRubricaIva.GetString(1) <> "" Then
                                        contaRubrica = ReaderRubricaIva.GetString(1)
                                    End If
                                End While

                                ReaderRubricaIva.Close()

                                ' VAT is taken out of a VAT-inclusive total: total × rate / (100 +
                                ' rate). Example: total 123 with code "23" gives 23.00 VAT and
                                ' 100.00 incidence. "6" becomes "06"; a code that is no number, such
                                ' as "ND", counts as rate 0.
                                Dim codIvaLinha As String = (obj.Linhas(i).CodIva.ToString()).PadLeft(2, "0"c)
                                Dim AlicIvaDbl As Double = Val(codIvaLinha)
                                Dim valorIva As Object = Math.Round(valorTotalLin * (AlicIvaDbl / (100 + AlicIvaDbl)), 2)
                                Dim Incidencia As Object = Math.Round(valorTotalLin - valorIva, 2)
                                newLin.CodIva = codIvaLinha
                                newLin.ValorIva = valorIva
                                newLin.Incidencia = Incidencia

                                ' The found rubric replaces the new line's description and the
                                ' incoming line's rubric and description. When i is 0 this changes
                                ' obj.Linhas(0).Rubrica, so later lookups and later lines build
                                ' their pattern from the new name.
                                If Not String.IsNullOrEmpty(consultaRubrica) Then
                                    newLin.Descricao = consultaRubrica
                                    obj.Linhas(i).Rubrica = consultaRubrica
                                    obj.Linhas(i).Descricao = consultaRubrica
                                End If
                            Else
                                ' Double.Parse uses the current culture. It throws when iva is not
                                ' a number, for example when no rubric row was found and the
                                ' line's VAT code is also empty.
                                alicIva = Double.Parse(iva)
                                Dim valorIva As Object = Math.Round(valorTotalLin * (alicIva / (100 + alicIva)), 2)
                                Dim Incidencia As Object = Math.Round(valorTotalLin - valorIva, 2)
                                newLin.CodIva = iva
                                newLin.ValorIva = valorIva
                                newLin.Incidencia = Incidencia
                            End If
                        End If
                        alicIva = Val(obj.Linhas(i).CodIva)
                        newLin.CBLContaLigacaoGeral = contaRubrica
                        If Not motorBaseRubrica.Vazia Then
                            newLin.CBLContaLigacaoGeral = contaRubrica
                        End If
                        newObj.Linhas.Insere(newLin)

                    Next
                Else
                    ' Without allocation keys, each line is copied once and its incidence is added
                    ' to the running total.
                    obj.ValorTotal += obj.Linhas(i).Incidencia
                    Dim newLin As CctBE100.CctBELinhaPendente
                    newLin = obj.Linhas(i).getObj
                    ' The cost centre comes from the incoming line. The economic, functional and
                    ' organic links are cleared, and pro-rata and deductible VAT are set to 0.
                    newLin.CBLContaLigacaoCentrosCusto = obj.Linhas(i).CentroCusto
                    newLin.CBLContaLigacaoEconomica = Nothing
                    newLin.CBLContaLigacaoFuncional = Nothing
                    newLin.CBLContaLigacaoGeral = Nothing
                    newLin.CBLContaLigacaoOrganica = Nothing
                    newLin.TaxaProRata = 0
                    newLin.PercIvaDedutivel = 0

                    newLin.CBLContaLigacaoGeral = contaRubrica
                    If Not motorBaseRubrica.Vazia Then
                        ' When the platform found the rubric, its code is joined to the front of
                        ' contaRubrica; otherwise contaRubrica is used alone.
                        newLin.CBLContaLigacaoGeral = motorBaseRubrica.Valor(0) + contaRubrica
                    End If
                    newObj.Linhas.Insere(newLin)
                End If
            Next

            ' The third-party record is read through the motor parameter, not MotorPRI. When no
            ' record comes back, or EfectuaRetencao is False, no withholding is set.
            Dim _outroTERBE As BasBE100.BasBEOutroTerceiro = motor.Base.OutrosTerceiros.Edita(newObj.Entidade)

            If Not IsNothing(_outroTERBE) Then
                Dim _retencao As Boolean = _outroTERBE.EfectuaRetencao

                If _retencao Then
                    Dim _resumoRetencoes As CctBE100.CctBEResumoRetencoes = MotorPRI.PagamentosRecebimentos.Pendentes.CalculaRetencoes(newObj.ValorTotal, newObj.TotalIva, newObj)
                    newObj.Retencoes = _resumoRetencoes
                End If
            End If

            ' Related data is filled only after all lines are inserted and withholdings are set.
            ' The restores below then overwrite what it set for dates, number and, for non-EUR
            ' documents, currency.
            MotorPRI.PagamentosRecebimentos.Pendentes.PreencheDadosRelacionados(newObj)

            Logs.InsereLog2(obj.TipoDoc + "_" + obj.Serie + "_" + obj.Entidade + " -  preenchedadosrelacionados  ")

            newObj.DataDoc = objOriginal.DataDoc.ToShortDateString()
            newObj.DataVenc = objOriginal.DataVenc.ToShortDateString()
            newObj.DataIntroducao = objOriginal.DataIntroducao.ToShortDateString()
            newObj.NumDoc = objOriginal.NumDoc

            If objOriginal.Moeda <> "EUR" Then
                newObj.Moeda = objOriginal.Moeda
                newObj.Cambio = objOriginal.Cambio
            End If
            ' This is the last value contaRubrica took, which can come from the VAT lookup of the
            ' last split line.
            newObj.ContaCBL = contaRubrica

            Logs.InsereLog2(obj.TipoDoc + "_" + obj.Serie + "_" + obj.Entidade + " -  MyBase.Add  ")

            MyBase.Add(newObj, p)
            Return newObj.NumDoc
        End Function

    End Class

    '///////////////////////////////// BASE
    Public Overloads Sub Add(ByVal obj As CctBE100.CctBEPendente, ByVal p As MotorIIObj.Permissao)
        ' The document type itself is the permission item checked, so rights are granted per type.
        If Not Permissoes.ValidaUtilizador("Pendentes", obj.Tipodoc, "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        MotorPRI.PagamentosRecebimentos.Pendentes.Actualiza(obj)
    End Sub

    ''' <summary>
    ''' GetAll and GetTotais run the given SQL unchanged after the "Visualizar" check on
    ''' "Pendentes".
    ''' </summary>
    Public Function GetAll(ByVal sql As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Pendentes", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    Public Function GetTotais(ByVal sql As String, ByVal p As MotorIIObj.Permissao) As DataSet
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Pendentes", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        Return Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, sql)
    End Function

    ''' <summary>
    ''' True when any history row has that entity, type and number with a DataDoc in Ano. With no
    ''' row, the function ends and returns False.
    ''' </summary>
    Public Function CheckNumDocExterno(ByVal p As MotorIIObj.Permissao, ByVal Entidade As String, ByVal NumDocExterno As String, ByVal TipoDoc As String, ByVal Ano As Integer) As Boolean
        If Not Permissoes.ValidaUtilizador("Categorias de Informação", "Pendentes", "Visualizar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        ' Ano is an Integer, so placing it in the text keeps it numeric. The other values are sent
        ' as parameters, with Nothing turned into "".
        Dim cmd As String = "Select Id from historico where year(datadoc) = " & Ano.ToString & " and Entidade=@Entidade and TipoDoc=@TipoDoc and NumDoc =@NumDoc"
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(GetConnectionString(p.Empresa), CommandType.Text, cmd,
                                                                                       New SqlClient.SqlParameter("@Entidade", If(Entidade, "")),
                                                                                       New SqlClient.SqlParameter("@TipoDoc", If(TipoDoc, "")),
                                                                                       New SqlClient.SqlParameter("@NumDoc", If(NumDocExterno, "")))

        For Each row As DataRow In ds.Tables(0).Rows
            Return True
        Next

    End Function

    Public Class Flag
        Inherits ContasCorrentes

        ''' <summary>
        ''' Only sales-module documents of customers within the two dates are counted. The left join
        ''' keeps documents with no pending row, whose NULL ValorPendente SUM ignores. Dates are
        ''' written as month-day-year text, and results are grouped by entity and document type.
        ''' </summary>
        Public Overloads Function GetTotais(ByVal Entidade As String, ByVal dataInicio As Date, ByVal dataFim As Date, ByVal p As MotorIIObj.Permissao) As DataSet
            Dim strSQL As String = String.Format("Select  Historico.Entidade, Historico.tipoDoc, sum(Pendentes.ValorPendente) as ValorPendente , sum(Historico.ValorTotal) as ValorTotal" &
                       " from historico " &
                       " left join Pendentes on Pendentes.IdHistorico = Historico.ID " &
                       " where Historico.Modulo = 'V' and Historico.TipoEntidade = 'C' and Historico.dataDoc between '{0}' and '{1}'", dataInicio.ToString("MM-dd-yyyy"), dataFim.ToString("MM-dd-yyyy"))

            ' A null or empty Entidade leaves the query over all customers.
            If Not String.IsNullOrEmpty(Entidade) Then
                strSQL &= String.Format(" and Historico.Entidade='{0}' ", Entidade.Replace("'", "''"))
            End If

            strSQL &= String.Format(" group by Historico.Entidade , Historico.tipoDoc ")
            Return MyBase.GetTotais(strSQL, p)
        End Function

        Public Overloads Function GetAll(ByVal Entidade As String, ByVal dataInicio As Date, ByVal dataFim As Date, ByVal tipoDoc As String, ByVal p As MotorIIObj.Permissao) As DataSet
            ' One row per history and pending pair. ValorOrigem is total minus VAT, for example
            ' 123 − 23 = 100, and ValorPendente is NULL for documents without a pending row.
            Dim strSQL As String = String.Format("Select Historico.NumDoc, Historico.TipoDoc, Historico.Serie , Historico.DataDoc, Historico.Entidade, Historico.ValorTotal - Historico.TotalIva AS ValorOrigem, Pendentes.ValorPendente , Historico.ValorTotal " &
                       " from historico " &
                       " left join Pendentes on Pendentes.IdHistorico = Historico.ID" &
                       " where Historico.Modulo = 'V' and Historico.TipoEntidade = 'C' ")

            If Not String.IsNullOrEmpty(Entidade) Then
                strSQL &= String.Format(" and Historico.Entidade='{0}' ", Entidade.Replace("'", "''"))
            End If
            strSQL &= String.Format(" and Historico.dataDoc between '{0}' and '{1}' ", dataInicio.ToString("MM-dd-yyyy"), dataFim.ToString("MM-dd-yyyy"))
            Return MyBase.GetAll(strSQL, p)

        End Function

        Public Function AddAnexo(ByVal p As MotorIIObj.Permissao, ByVal anexo As MotorIIObj.Anexo)
            If Not Permissoes.ValidaUtilizador("Pendentes", anexo.TipoDoc, "Criar", p) Then Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            ' Uses the same "000" launch type that Zalrodor.Add gives new documents. Only
            ' IDHistorico of the result is used, to link the attachment.
            Dim objPend =
                MotorPRI.PagamentosRecebimentos.Pendentes.Edita("000", anexo.Modulo, anexo.TipoDoc, anexo.Serie, anexo.NumDoc, 1,
                                                                0)
            ' CaminhoAnexo rejects names that would resolve outside the configured folder before
            ' the path is used.
            Dim path As String = CaminhoAnexo(ConfigurationManager.AppSettings("AnexoPath"), anexo.FileName)

            ' A separate platform session is opened for each call, with the user and password from
            ' app settings. Finally closes it even when attaching throws.
            Dim motor2 As New StdPlatBS100.StdPlatBS
            Dim InfoEmp As New StdPlatBS100.StdBSConfApl
            Dim ctx As New StdBE100.StdBETransaccao

            InfoEmp.AbvtApl = "ERP"
            InfoEmp.Instancia = "Default"
            InfoEmp.Utilizador = ConfigurationManager.AppSettings("Utilizador")
            InfoEmp.PwdUtilizador = ConfigurationManager.AppSettings("Password")
            InfoEmp.LicVersaoMinima = "10.00"
            InfoEmp.VersaoPrincipal = "10.00"

            motor2.AbrePlataformaEmpresa(p.Empresa, ctx, InfoEmp, StdBE100.StdBETipos.EnumTipoPlataforma.tpEmpresarial)

            Try
                motor2.Anexos.AdicionaAnexoSemDescricao(StdPlatBE100.StdBETipos.EnumTabelaAnexos.DocumentosVenda, path, objPend.IDHistorico)
            Finally
                motor2.FechaPlataformaEmpresa()
            End Try
            ' The file is deleted only after a successful attach. If AdicionaAnexoSemDescricao
            ' throws, this line is not reached and the file stays.
            IO.File.Delete(path)

            Return True
        End Function

        ''' <summary>
        ''' Resolves the folder, or the current directory when it is empty, to a full path ending in
        ''' one separator, then resolves the name against it. Example: folder C:\anexos with name
        ''' ..\x.txt resolves to C:\x.txt, which does not start with C:\anexos\, so it throws. An
        ''' empty name resolves to the folder itself and is rejected too.
        ''' </summary>
        Private Shared Function CaminhoAnexo(ByVal pasta As String, ByVal nomeFicheiro As String) As String
            Dim pastaCompleta As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(pasta), ".", pasta)).TrimEnd("\"c, "/"c) + IO.Path.DirectorySeparatorChar
            Dim ficheiroCompleto As String = IO.Path.GetFullPath(IO.Path.Combine(pastaCompleta, If(nomeFicheiro, "")))
            If Not ficheiroCompleto.StartsWith(pastaCompleta, StringComparison.OrdinalIgnoreCase) OrElse ficheiroCompleto.Length = pastaCompleta.Length Then
                Throw New Exception("Nome de ficheiro de anexo inválido!")
            End If
            ' VB strings have no escapes, so the returned path joins the raw folder and name with
            ' two backslash characters.
            Return pasta + "\\" + nomeFicheiro
        End Function
    End Class
End Class
