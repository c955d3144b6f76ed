Imports MotorIIObj
Imports CmpBE100
Imports StdBE100
Imports System.Data.SqlClient
Imports MotorIIObj.Ellarix
Imports System.IO
Imports StdPlatBE100
Imports StdPlatBS100
Imports System.Configuration
''' <summary>
''' Handles purchase documents backed by MotorPRI.Compras.Documentos. The outer class works on the
''' engine's CmpBEDocumentoCompra. The nested Flag class accepts and returns MotorIIObj.Flag types
''' and reaches the engine through the outer methods.
''' </summary>
Public Class DocumentoCompras
    Inherits GlobalConfig




    ''' <summary>
    ''' Saves a purchase document after checking the Criar permission for its Tipodoc. It fills
    ''' defaults, lets the engine fill related data, restores the caller's payment and date fields,
    ''' derives missing dates, and stamps the user before Actualiza.
    ''' </summary>
    Public Sub Add(ByVal obj As CmpBEDocumentoCompra, objMovBancario As TesBE100.TesBEMovimentoBancario, ByVal p As MotorIIObj.Permissao)
        If Not Permissoes.ValidaUtilizador("Documentos de Compra", obj.Tipodoc, "Criar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If
        ' Zero exchange rates become 1 and a missing currency becomes EUR, so a zero rate is not
        ' passed on.
        If obj.Cambio = 0 Then obj.Cambio = "1"
        If obj.CambioMAlt = 0 Then obj.CambioMAlt = "1"
        If obj.CambioMBase = 0 Then obj.CambioMBase = 1
        If String.IsNullOrEmpty(obj.Moeda) Then obj.Moeda = "EUR"


        If String.IsNullOrEmpty(obj.LocalOperacao) Then obj.LocalOperacao = "0"
        ' A missing external number takes the document's own NumDoc. TipoEntidade is then forced
        ' to "F" whatever the caller sent.
        If String.IsNullOrEmpty(obj.NumDocExterno) Then obj.NumDocExterno = obj.NumDoc

        obj.TipoEntidade = "F"

        ' Snapshot of the caller's fields, taken before PreencheDadosRelacionados. It lets
        ' ModoPag, DataDoc and CondPag be put back afterwards, and lets the dates be tested as the
        ' caller sent them.
        Dim doccompmotor = New MotorIIObj.Ellarix.DocumentoCompra
        doccompmotor.ModoPag = obj.ModoPag
        doccompmotor.DataDoc = obj.DataDoc
        doccompmotor.DataVenc = obj.DataVenc
        doccompmotor.DataIntroducao = obj.DataIntroducao
        doccompmotor.CondPag = obj.CondPag

        If obj.Moeda <> "EUR" Then
            doccompmotor.Moeda = obj.Moeda
            doccompmotor.Cambio = obj.Cambio
        End If


        MotorPRI.Compras.Documentos.PreencheDadosRelacionados(obj)

        obj.ModoPag = doccompmotor.ModoPag
        obj.DataDoc = doccompmotor.DataDoc
        obj.CondPag = doccompmotor.CondPag


        ' A Date left at its default has year 1, so any year before 1900 counts as unset. The due
        ' date is then calculated from DataDoc and CondPag, and DataIntroducao below falls back to
        ' DataDoc in the same way.
        If doccompmotor.DataVenc.Year < 1900 Then
            obj.DataVenc = MotorPRI.Compras.Documentos.CalculaDataVenc(doccompmotor.DataDoc, doccompmotor.CondPag, "", "")
        End If

        If doccompmotor.DataIntroducao.Year < 1900 Then obj.DataIntroducao = doccompmotor.DataDoc


        ''-----IMPORTANTE Para definir o utilizador que realizou a operacao.
        obj.Utilizador = p.Utilizador
        MotorPRI.Compras.Documentos.Actualiza(obj)


    End Sub
    ''' <summary>
    ''' Loads the engine's full document by type, series and number after the Visualizar check for
    ''' that type. The Flag variants rely on this check.
    ''' </summary>
    Public Function GetOne(ByVal TipoDoc As String, ByVal Serie As String, ByVal numDoc As Integer, ByVal p As MotorIIObj.Permissao) As CmpBE100.CmpBEDocumentoCompra
        If Not Permissoes.ValidaUtilizador("Documentos de Compra", TipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Return MotorPRI.Compras.Documentos.Edita("000", TipoDoc, Serie, numDoc)

    End Function
    ''' <summary>
    ''' Produces the PDF bytes of a purchase document. Mapas renders it to a temporary file, the
    ''' bytes are read and the file deleted, and the document is then marked as printed.
    ''' </summary>
    Public Function GetDocPdf(tipoDoc As String, numDoc As Integer, serie As String, ByVal numVia As MotorIIObj.Mapa.ViaDocumento, ByVal p As MotorIIObj.Permissao, exportToCrystal As Boolean) As Byte()
        If Not Permissoes.ValidaUtilizador("Documentos de Compra", tipoDoc, "Visualizar", p) Then
            Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
        End If

        Dim objmapa As New Mapas
        ' The PathPdf setting is joined to a random integer with no separator, so it acts as a
        ' file-name prefix. It must end in a separator to point inside a folder.
        Dim pathfile As String = ConfigurationManager.AppSettings("PathPdf") & New Random().Next()

        objmapa.DocToPdfCompras(numDoc, tipoDoc, serie, numVia, pathfile.ToString, p, exportToCrystal)
        Dim filebytearray As Byte() = Getfile(pathfile)
        File.Delete(pathfile)

        ' The printed flag is set only after the file was produced and read. Quotes in type and
        ' series are doubled for the SQL literal, and numDoc is an Integer, so it needs no
        ' escaping.
        executeCommandNonQuery($"update cabecComprasStatus set DocImp = 'True' from cabecComprasStatus inner join  cabecCompras on id = idCabecCompras where numDoc  = '{numDoc}' and TipoDoc = '{Replace(tipoDoc, "'", "''")}' and Serie = '{Replace(serie, "'", "''")}' ", p)

        Return filebytearray
    End Function
    ''' <summary>
    ''' Adapts DocumentoCompras to MotorIIObj.Flag objects. MyBase calls reach the engine-level
    ''' methods, and its own GetOne shadows the base one.
    ''' </summary>
    Public Class Flag
        Inherits DocumentoCompras

        ''' <summary>
        ''' Validates a Flag document, copies its lines into the wrapped engine document, saves it
        ''' through the outer Add, and returns obj.NumDoc. The permission check uses obj.Tipodoc
        ''' before the empty-Tipodoc check runs.
        ''' </summary>
        Public Overloads Function Add(ByVal obj As MotorIIObj.Flag.DocumentoCompra, ByVal p As MotorIIObj.Permissao) As Integer
            If Not Permissoes.ValidaUtilizador("Documentos de Compra", obj.Tipodoc, "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
            If String.IsNullOrEmpty(obj.Tipodoc) Then
                Throw New Exception("O tipo Documento não está preenchido")
            End If
            ' Dates before 2000 are treated as not filled in, which also catches a default Date.
            If obj.DataDoc.Year < 2000 Then
                Throw New Exception("A data do Documento não está preenchida")
            End If
            If String.IsNullOrEmpty(obj.CondPag) Then
                Throw New Exception("A condição de Pagamento não se encontra preenchida")
            End If
            If String.IsNullOrEmpty(obj.ModoPag) Then
                Throw New Exception("O modo pagamento não se encontra preenchido")
            End If
            If String.IsNullOrEmpty(obj.NumContribuinte) Then
                Throw New Exception("O número Contribuinte não se encontra preenchido")
            End If
            If String.IsNullOrEmpty(obj.Entidade) Then
                Throw New Exception("A entidade não se encontra preenchida.")
            End If

            If String.IsNullOrEmpty(obj.Serie) Then
                Throw New Exception("A série não se encontra preenchida.")
            End If

            If obj.Linhas Is Nothing Then
                Throw New Exception("O documento não possui linhas.")
            End If

            If obj.Linhas.Length = 0 Then
                Throw New Exception("O documento não possui linhas.")
            End If

            ' Each line is checked, normalized and inserted into the engine document in turn. A
            ' failure on a later line leaves the earlier ones already inserted in
            ' obj.getObj().Linhas.
            For i As Integer = 0 To obj.Linhas.Length - 1
                If obj.Linhas(i) Is Nothing Then
                    Throw New Exception("Linha Inválida")
                End If
                ' Lines with an article default to TipoLinha 10 and unit UN. Lines without one get
                ' TipoLinha 60 and skip the quantity, price and VAT checks, but still need a
                ' description.
                If Not String.IsNullOrEmpty(obj.Linhas(i).Artigo) Then
                    If String.IsNullOrEmpty(obj.Linhas(i).getObj().TipoLinha) Then obj.Linhas(i).getObj().TipoLinha = 10
                    If String.IsNullOrEmpty(obj.Linhas(i).Unidade) Then obj.Linhas(i).Unidade = "UN"
                Else
                    obj.Linhas(i).getObj().TipoLinha = 60
                End If

                If Len(obj.Linhas(i).Artigo) > 0 Then
                    If obj.Linhas(i).Quantidade <= 0 Then Throw New Exception("O campo Quantidade não está preenchido")
                    If obj.Linhas(i).PrecUnit <= 0 Then Throw New Exception("O campo preço unitário não se encontra preenchido.")

                    If String.IsNullOrEmpty(obj.Linhas(i).CodIva) Then Throw New Exception("O campo CodIva é obrigatório")
                    ' The VAT rate is taken from the engine's table for CodIva rather than from
                    ' the caller, and deductibility is set to 100 percent.
                    obj.Linhas(i).getObj().TaxaIva = MotorPRI.Base.Iva.Edita(obj.Linhas(i).CodIva).Taxa
                    obj.Linhas(i).getObj().PercIvaDedutivel = 100
                End If

                If Len(obj.Linhas(i).Descricao) = 0 Then
                    Throw New Exception("O campo descrição não está preenchido.")
                End If
                obj.getObj().Linhas.Insere(obj.Linhas(i).getObj())

            Next

            ' No bank movement is passed. The outer Add repeats the permission check and applies
            ' its defaults before saving.
            Add(obj.getObj(), Nothing, p)

            Return obj.NumDoc

        End Function
        ''' <summary>
        ''' Saves the documents one by one in input order and returns their numbers in that order.
        ''' An exception stops the loop, and documents already saved stay in place.
        ''' </summary>
        Public Function AddArr(obj() As MotorIIObj.Flag.DocumentoCompra, ByVal p As MotorIIObj.Permissao) As List(Of Integer)
            Dim _arr As New List(Of Integer)
            For index = 0 To obj.Length - 1
                _arr.Add(Add(obj(index), p))
            Next

            Return _arr
        End Function
        ''' <summary>
        ''' Lists purchase documents dated between the two dates, optionally narrowed to one
        ''' supplier and one type. Each document is returned fully loaded with its lines.
        ''' </summary>
        Public Function GetAllByFornecedor(ByVal fornecedor As String, ByVal tipoDoc As String, ByVal dataInicial As Date, ByVal dataFinal As Date, ByVal p As MotorIIObj.Permissao) As List(Of MotorIIObj.Flag.DocumentoCompra)
            If Not Permissoes.ValidaUtilizador("Documentos de Compra", tipoDoc, "Visualizar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If
            If dataInicial.Year < 2000 Then
                Throw New Exception("A dataInicial é obrigatória")
            End If
            If dataFinal.Year < 2000 Then
                Throw New Exception("A dataFinal é obrigatória")
            End If
            ' Only the date part is used, formatted as yyyy-MM-dd, and BETWEEN includes both ends.
            ' The select list comes from GetPropertiesDecoratedValue for the Flag type, but only
            ' Tipodoc, Serie and NumDoc are read from each row.
            Dim strSql As String = $"Select {GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.DocumentoCompra))} from  CabecCompras " &
                                    $"where dataDoc between '{dataInicial.ToString("yyyy-MM-dd")}' and '{dataFinal.ToString("yyyy-MM-dd")}' "


            ' An empty supplier or type means no filter on that column. Quotes are doubled before
            ' the values enter the SQL text.
            If Not String.IsNullOrEmpty(fornecedor) Then strSql &= $" and Entidade ='{Replace(fornecedor, "'", "''")}'"
            If Not String.IsNullOrEmpty(tipoDoc) Then strSql &= $" and tipoDoc = '{Replace(tipoDoc, "'", "''")}'"

            Dim dtReader As SqlDataReader
            Dim lstObjConv As New List(Of MotorIIObj.Flag.DocumentoCompra)
            Dim objDocumentoCompra As New MotorIIObj.Flag.DocumentoCompra

            dtReader = executeReader(strSql, p)
            Try
                Do While dtReader.Read
                    objDocumentoCompra.Tipodoc = dtReader("Tipodoc").ToString
                    objDocumentoCompra.Serie = dtReader("Serie").ToString
                    objDocumentoCompra.NumDoc = dtReader("NumDoc").ToString


                    ' Resolves to the shadowing Flag GetOne, so each row costs one full engine
                    ' load and one permission check while the reader is still open.
                    objDocumentoCompra = GetOne(objDocumentoCompra.Tipodoc, objDocumentoCompra.Serie, objDocumentoCompra.NumDoc, p)

                    lstObjConv.Add(objDocumentoCompra)
                    objDocumentoCompra = New MotorIIObj.Flag.DocumentoCompra
                Loop
            Finally
                If Not dtReader Is Nothing Then
                    dtReader.Close()
                End If
            End Try
            Return lstObjConv
        End Function

        ''' <summary>
        ''' Loads the engine document through the outer GetOne, which performs the permission check.
        ''' It then copies the header fields and lines into a new Flag document.
        ''' </summary>
        Shadows Function GetOne(TipoDoc As String, Serie As String, NumDoc As Integer, p As MotorIIObj.Permissao) As MotorIIObj.Flag.DocumentoCompra
            Dim objRetorno As New MotorIIObj.Flag.DocumentoCompra


            Dim objCompra As CmpBE100.CmpBEDocumentoCompra

            objCompra = MyBase.GetOne(TipoDoc, Serie, NumDoc, p)


            objRetorno.Tipodoc = objCompra.Tipodoc
            objRetorno.NumDoc = objCompra.NumDoc
            objRetorno.DataDoc = objCompra.DataDoc
            objRetorno.Entidade = objCompra.Entidade
            objRetorno.CondPag = objCompra.CondPag
            objRetorno.ModoPag = objCompra.ModoPag
            objRetorno.Moeda = objCompra.Moeda
            objRetorno.Serie = objCompra.Serie
            objRetorno.Nome = objCompra.Nome
            objRetorno.Morada = objCompra.Morada
            objRetorno.Localidade = objCompra.Localidade
            objRetorno.CodigoPostal = objCompra.CodigoPostal
            objRetorno.LocalidadeCodigoPostal = objCompra.LocalidadeCodigoPostal
            objRetorno.NumContribuinte = objCompra.NumContribuinte
            objRetorno.DataIntroducao = objCompra.DataIntroducao


            Dim objLinhaCompra As CmpBE100.CmpBELinhaDocumentoCompra
            Dim objFlagLinhaCompra As MotorIIObj.Flag.LinhaDocumentoCompra
            Dim num As Integer = objCompra.Linhas.NumItens




            ' The engine's line collection is read with indices 1 to NumItens, while the array is
            ' zero-based, hence index - 1. With 3 lines, GetEdita(1..3) fills itensArr(0..2). With
            ' no lines the upper bound is -1, giving an empty array.
            Dim itensArr(num - 1) As MotorIIObj.Flag.LinhaDocumentoCompra

            For index = 1 To num

                objLinhaCompra = objCompra.Linhas.GetEdita(index)

                objFlagLinhaCompra = New MotorIIObj.Flag.LinhaDocumentoCompra
                objFlagLinhaCompra.Artigo = objLinhaCompra.Artigo
                objFlagLinhaCompra.Descricao = objLinhaCompra.Descricao
                objFlagLinhaCompra.CodIva = objLinhaCompra.CodIva
                objFlagLinhaCompra.Unidade = objLinhaCompra.Unidade
                objFlagLinhaCompra.Quantidade = objLinhaCompra.Quantidade
                objFlagLinhaCompra.PrecUnit = objLinhaCompra.PrecUnit
                objFlagLinhaCompra.Armazem = objLinhaCompra.Armazem
                itensArr(index - 1) = objFlagLinhaCompra
            Next

            objRetorno.Linhas = itensArr


            Return objRetorno
        End Function

        ''' <summary>
        ''' numVia arrives as a String and is converted to the ViaDocumento enum at run time when
        ''' passed on. It must therefore hold a value that converts to that enum.
        ''' </summary>
        Public Overloads Function GetDocPdf(tipoDoc As String, numDoc As Integer, serie As String, numVia As String, ByVal p As MotorIIObj.Permissao, exportToCrystal As Boolean) As Byte()
            Return MyBase.GetDocPdf(tipoDoc, numDoc, serie, numVia, p, exportToCrystal)
        End Function

        ''' <summary>
        ''' Loads every purchase document in CabecCompras, one full engine load per row. There is no
        ''' check here, but each GetOne checks Visualizar for that document's type and throws on the
        ''' first one denied.
        ''' </summary>
        Public Function GetAll(ByVal p As MotorIIObj.Permissao) As List(Of MotorIIObj.Flag.DocumentoCompra)
            Dim strSql As String = $"Select {GetPropertiesDecoratedValue(GetType(MotorIIObj.Flag.DocumentoCompra))} from  CabecCompras "

            Dim dtReader As SqlDataReader
            Dim lstObjConv As New List(Of MotorIIObj.Flag.DocumentoCompra)
            Dim objDocumentoCompra As New MotorIIObj.Flag.DocumentoCompra

            dtReader = executeReader(strSql, p)
            Try
                Do While dtReader.Read
                    objDocumentoCompra.Tipodoc = dtReader("Tipodoc").ToString
                    objDocumentoCompra.Serie = dtReader("Serie").ToString
                    objDocumentoCompra.NumDoc = dtReader("NumDoc").ToString


                    objDocumentoCompra = GetOne(objDocumentoCompra.Tipodoc, objDocumentoCompra.Serie, objDocumentoCompra.NumDoc, p)

                    lstObjConv.Add(objDocumentoCompra)
                    objDocumentoCompra = New MotorIIObj.Flag.DocumentoCompra
                Loop
            Finally
                dtReader.Close()
            End Try

            Return lstObjConv
        End Function

        ''' <summary>
        ''' Attaches a file from the AnexoPath folder to a purchase document, then deletes the file.
        ''' No return type is declared, so True is returned as Object.
        ''' </summary>
        Public Function AddAnexo(ByVal p As MotorIIObj.Permissao, ByVal anexo As MotorIIObj.Anexo)
            If Not Permissoes.ValidaUtilizador("Documentos de Compra", anexo.TipoDoc, "Criar", p) Then
                Throw New Exception("O utilizador autenticado não possui permissões para realizar a operação desejada!")
            End If

            Dim DocumentoCompra As Object
            ' The document is loaded before the file name is checked, and its id links the
            ' attachment.
            DocumentoCompra = MotorPRI.Compras.Documentos.Edita("000", anexo.TipoDoc, anexo.Serie, anexo.NumDoc)

            Dim ficheiro As String = $"{ConfigurationManager.AppSettings("AnexoPath")}\\{anexo.FileName}"
            ' Rejects names that resolve outside AnexoPath, such as ones with ..\ segments or an
            ' absolute path.
            If Not FicheiroDentroDaPasta(ConfigurationManager.AppSettings("AnexoPath"), anexo.FileName) Then
                Throw New Exception("O nome do ficheiro não é válido.")
            End If

            Dim objStdPlataforma As New StdPlatBS100.StdPlatBS
            Dim objABSEmpresa As New StdBE100.StdBETransaccao
            Dim StdPlatBEConfLocal As New StdBSConfApl

            ' A separate platform session is opened for the company, using the Utilizador and
            ' Password settings.
            With StdPlatBEConfLocal
                .AbvtApl = "ERP"                    'mesolha do utilizador
                .Instancia = "Default"
                .Utilizador = ConfigurationManager.AppSettings("Utilizador")
                .PwdUtilizador = ConfigurationManager.AppSettings("Password")
                .LicVersaoMinima = "10.00"
                .VersaoPrincipal = "10.00"
            End With

            objStdPlataforma.AbrePlataformaEmpresa(p.Empresa, objABSEmpresa, StdPlatBEConfLocal, CType(1, StdBE100.StdBETipos.EnumTipoPlataforma))

            ' The Finally block closes the platform session even when adding the attachment
            ' throws.
            Try
                objStdPlataforma.Anexos().AdicionaAnexoSemDescricao(40, ficheiro, DocumentoCompra.id)
            Finally
                objStdPlataforma.FechaPlataformaEmpresa()
            End Try

            ' Reached only after a successful attach, so a failed attach leaves the file in the
            ' folder.
            File.Delete(ficheiro)

            Return True
        End Function

        ''' <summary>
        ''' Returns True only when nomeFicheiro resolves to a path strictly inside pasta, and an
        ''' empty pasta means the current folder. The root is normalized to end in one separator, so
        ''' C:\Anexos does not accept C:\AnexosX. GetFullPath resolves .. segments, and an absolute
        ''' name replaces the root in Path.Combine and fails the prefix test. Example: with root
        ''' C:\Anexos\, fatura.pdf gives True, while ..\outro.pdf resolves to C:\outro.pdf and gives
        ''' False.
        ''' </summary>
        Private Shared Function FicheiroDentroDaPasta(ByVal pasta As String, ByVal nomeFicheiro As String) As Boolean
            If String.IsNullOrEmpty(nomeFicheiro) Then Return False
            Dim raiz As String = Path.GetFullPath(If(String.IsNullOrEmpty(pasta), ".", pasta)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim destino As String = Path.GetFullPath(Path.Combine(raiz, nomeFicheiro))
            ' The length test rejects names such as "." that resolve to the folder itself.
            Return destino.StartsWith(raiz, StringComparison.OrdinalIgnoreCase) AndAlso destino.Length > raiz.Length
        End Function
    End Class
End Class
