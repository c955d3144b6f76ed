' Stand-in for the ERP's engine (ErpBS100.ErpBS), the MotorPRI that callers open and set on each
' service. The ERP is a whole host program that cannot be had here and is not rebuilt: this keeps
' what Actualiza is given in memory, keyed as the callers key it, and does the plainest thing that
' follows from its input where the callers ask it to calculate. Consulta runs its SQL on the open
' company's database through the SQL Server replacement.
Imports BasBE100
Imports CblBE100
Imports CctBE100
Imports CmpBE100
Imports RhpBE100
Imports StdBE100
Imports TesBE100
Imports VndBE100

Namespace ErpBS100

    Public Class ErpBS
        Private _empresa As String

        Public ReadOnly Property Base As MotorBase
        Public ReadOnly Property Vendas As MotorVendas
        Public ReadOnly Property Compras As MotorCompras
        Public ReadOnly Property Contabilidade As New MotorContabilidade
        Public ReadOnly Property PagamentosRecebimentos As MotorPagamentosRecebimentos
        Public ReadOnly Property Tesouraria As New MotorTesouraria
        Public ReadOnly Property RecursosHumanos As New MotorRecursosHumanos

        Public Sub New()
            Base = New MotorBase
            Vendas = New MotorVendas(Me)
            Compras = New MotorCompras(Me)
            PagamentosRecebimentos = New MotorPagamentosRecebimentos(Me)
        End Sub

        ''' <summary>
        ''' Opens the engine on a company: its code names the connection string of its database.
        ''' User and password are taken as given (sign-in is not rebuilt).
        ''' </summary>
        Public Sub AbreEmpresa(ByVal empresa As String, ByVal utilizador As String, ByVal password As String)
            If System.Configuration.ConfigurationManager.ConnectionStrings(empresa) Is Nothing Then
                Throw New Exception("A empresa " & empresa & " não existe.")
            End If
            _empresa = empresa
        End Sub

        Friend ReadOnly Property LigacaoEmpresa As String
            Get
                If _empresa Is Nothing Then Throw New Exception("O motor não tem uma empresa aberta.")
                Return System.Configuration.ConfigurationManager.ConnectionStrings(_empresa).ConnectionString
            End Get
        End Property

        Public Function Consulta(ByVal sql As String) As StdBELista
            Return New StdBELista(Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(LigacaoEmpresa, CommandType.Text, sql).Tables(0))
        End Function
    End Class

    ''' <summary>
    ''' Records of one kind, kept in memory under the key the callers give. Actualiza stores a copy
    ''' and Edita hands one back, as a save to and a load from the database would; Edita of a
    ''' missing key returns Nothing.
    ''' </summary>
    Public Class Registos(Of T As Class)
        Private ReadOnly _chave As Func(Of T, Object())
        Private ReadOnly _partes As Integer
        Protected ReadOnly _registos As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal chave As Func(Of T, Object()))
            _chave = chave
            _partes = chave(Activator.CreateInstance(Of T)()).Length
        End Sub

        ''' <summary>The key's parts as text; parts given beyond the key's own (instalment, version) are ignored.</summary>
        Private Function Chave(ByVal partes As Object()) As String
            Return String.Join(ChrW(0), partes.Take(_partes).Select(Function(x) Convert.ToString(x).Trim()))
        End Function

        Public Overridable Sub Actualiza(ByVal obj As T, Optional ByVal empresa As String = "")
            _registos(Chave(_chave(obj))) = Copia.Duplica(obj)
        End Sub

        Public Function Edita(ByVal ParamArray chave As Object()) As T
            Dim obj As T = Nothing
            If _registos.TryGetValue(Me.Chave(chave), obj) Then Return Copia.Duplica(obj)
            Return Nothing
        End Function

        Public Function Existe(ByVal ParamArray chave As Object()) As Boolean
            Return _registos.ContainsKey(Me.Chave(chave))
        End Function

        Public Sub Remove(ByVal ParamArray chave As Object())
            _registos.Remove(Me.Chave(chave))
        End Sub

        Friend ReadOnly Property Todos As IEnumerable(Of T)
            Get
                Return _registos.Values
            End Get
        End Property
    End Class

    ''' <summary>Document numbering: the last number given in each module, type and series.</summary>
    Public Class MotorSeries
        Private ReadOnly _ultimos As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Public Function ProximoNumero(ByVal modulo As String, ByVal tipoDoc As String, ByVal serie As String, ByVal reserva As Boolean) As Integer
            Dim ultimo As Integer
            _ultimos.TryGetValue(Chave(modulo, tipoDoc, serie), ultimo)
            Return ultimo + 1
        End Function

        ''' <summary>Gives a new document (number 0) the series' next number; keeps a given one.</summary>
        Friend Function Numera(ByVal modulo As String, ByVal tipoDoc As String, ByVal serie As String, ByVal numDoc As Integer) As Integer
            Dim proximo = ProximoNumero(modulo, tipoDoc, serie, False)
            If numDoc = 0 Then numDoc = proximo
            _ultimos(Chave(modulo, tipoDoc, serie)) = Math.Max(proximo - 1, numDoc)
            Return numDoc
        End Function

        Private Shared Function Chave(ByVal modulo As String, ByVal tipoDoc As String, ByVal serie As String) As String
            Return modulo & ChrW(0) & tipoDoc & ChrW(0) & serie
        End Function
    End Class

    Public Class MotorBase
        Public ReadOnly Property Clientes As New Registos(Of BasBECliente)(Function(o) {o.Cliente})
        Public ReadOnly Property Fornecedores As New Registos(Of BasBEFornecedor)(Function(o) {o.Fornecedor})
        Public ReadOnly Property OutrosTerceiros As New Registos(Of BasBEOutroTerceiro)(Function(o) {o.Terceiro})
        Public ReadOnly Property Artigos As New Registos(Of BasBEArtigo)(Function(o) {o.Artigo})
        Public ReadOnly Property ArtigosPrecos As New Registos(Of BasBEArtigoMoeda)(Function(o) {o.Artigo, o.Moeda, o.Unidade})
        Public ReadOnly Property Moedas As New Registos(Of BasBEMoeda)(Function(o) {o.Moeda})
        Public ReadOnly Property Paises As New Registos(Of BasBEPais)(Function(o) {o.Pais})
        Public ReadOnly Property Iva As New Registos(Of BasBEIva)(Function(o) {o.IVA})
        Public ReadOnly Property EntidadesAssociadas As New Registos(Of BasBEEntidadeAssociada)(Function(o) {o.TipoEntidade, o.Entidade, o.TipoEntidadeAssociada, o.EntidadeAssociada})
        Public ReadOnly Property ContasBancariasTerceiros As New Registos(Of BasBEContaBancariaTerc)(Function(o) {o.TipoEntidade, o.Entidade, o.Conta})
        Public ReadOnly Property Series As New MotorSeries
    End Class

    Public Class MotorVendas
        Public ReadOnly Property Documentos As DocumentosVenda
        Public ReadOnly Property Vendedores As New Registos(Of VndBEVendedor)(Function(o) {o.Vendedor})
        Public ReadOnly Property TabVendas As New Registos(Of VndBETabVenda)(Function(o) {o.Documento})

        Friend Sub New(ByVal motor As ErpBS)
            Documentos = New DocumentosVenda(motor)
        End Sub
    End Class

    ''' <summary>Sales documents, keyed by branch, type, series and number.</summary>
    Public Class DocumentosVenda
        Inherits Registos(Of VndBEDocumentoVenda)
        Private ReadOnly _motor As ErpBS

        Friend Sub New(ByVal motor As ErpBS)
            MyBase.New(Function(o) {"000", o.Tipodoc, o.Serie, o.NumDoc})
            _motor = motor
        End Sub

        Public Overrides Sub Actualiza(ByVal obj As VndBEDocumentoVenda, Optional ByVal empresa As String = "")
            obj.NumDoc = _motor.Base.Series.Numera("V", obj.Tipodoc, obj.Serie, obj.NumDoc)
            MyBase.Actualiza(obj)
        End Sub

        ''' <summary>Fills the header fields left empty from the client's record.</summary>
        Public Sub PreencheDadosRelacionados(ByVal doc As VndBEDocumentoVenda)
            Dim cli = _motor.Base.Clientes.Edita(doc.Entidade)
            If cli Is Nothing Then Throw New Exception("O cliente " & doc.Entidade & " não existe.")
            If String.IsNullOrEmpty(doc.Nome) Then doc.Nome = cli.Nome
            If String.IsNullOrEmpty(doc.Morada) Then doc.Morada = cli.Morada
            If String.IsNullOrEmpty(doc.Localidade) Then doc.Localidade = cli.Localidade
            If String.IsNullOrEmpty(doc.CodigoPostal) Then doc.CodigoPostal = cli.CodigoPostal
            If String.IsNullOrEmpty(doc.LocalidadeCodigoPostal) Then doc.LocalidadeCodigoPostal = cli.LocalidadeCodigoPostal
            If String.IsNullOrEmpty(doc.NumContribuinte) Then doc.NumContribuinte = cli.NumContribuinte
            If String.IsNullOrEmpty(doc.CondPag) Then doc.CondPag = cli.CondPag
            If String.IsNullOrEmpty(doc.ModoPag) Then doc.ModoPag = cli.ModoPag
        End Sub

        Public Function CalculaDataVencimento(ByVal data As Date, ByVal condPag As String, ByVal dias As Integer, ByVal a As String, ByVal b As String) As Date
            Return DataVencimento(_motor, data, condPag).AddDays(dias)
        End Function

        ''' <summary>Each line's gross total, net value after its three discounts, and VAT at its code's rate.</summary>
        Public Sub CalculaValoresTotais(ByVal doc As VndBEDocumentoVenda)
            For Each l In doc.Linhas
                l.TotalIliquido = l.Quantidade * l.PrecUnit
                l.PrecoLiquido = l.TotalIliquido * (1 - l.Desconto1 / 100) * (1 - l.Desconto2 / 100) * (1 - l.Desconto3 / 100)
                Dim iva = _motor.Base.Iva.Edita(l.CodIva)
                l.TotalIva = If(iva Is Nothing, 0, l.PrecoLiquido * iva.Taxa / 100)
            Next
        End Sub

        ''' <summary>The sales document stand-in holds no withholding, so there is nothing to work out.</summary>
        Public Sub CalculaRetencoes(ByVal doc As VndBEDocumentoVenda, ByVal recalcula As Boolean)
        End Sub

        ''' <summary>
        ''' The report renderer is not rebuilt: it writes a small text file to the path given,
        ''' naming the document and the copy printed.
        ''' </summary>
        Public Function ImprimeDocumento(ByVal tipoDoc As String, ByVal serie As String, ByVal numDoc As Object, ByVal filial As String, ByVal numVia As Integer, ByVal impressora As String, ByVal preVisualiza As Boolean, ByVal ficheiro As String, ByVal copias As Integer) As Boolean
            If Not Existe(filial, tipoDoc, serie, numDoc) Then Throw New Exception("O documento " & tipoDoc & " " & serie & "/" & numDoc & " não existe.")
            IO.File.WriteAllText(ficheiro, "Documento: " & tipoDoc & " " & serie & "/" & numDoc & vbLf & "Via: " & numVia & vbLf)
            Return True
        End Function
    End Class

    Public Class MotorCompras
        Public ReadOnly Property Documentos As DocumentosCompra

        Friend Sub New(ByVal motor As ErpBS)
            Documentos = New DocumentosCompra(motor)
        End Sub
    End Class

    ''' <summary>Purchase documents, keyed by branch, type, series and number.</summary>
    Public Class DocumentosCompra
        Inherits Registos(Of CmpBEDocumentoCompra)
        Private ReadOnly _motor As ErpBS

        Friend Sub New(ByVal motor As ErpBS)
            MyBase.New(Function(o) {"000", o.Tipodoc, o.Serie, o.NumDoc})
            _motor = motor
        End Sub

        Public Overrides Sub Actualiza(ByVal obj As CmpBEDocumentoCompra, Optional ByVal empresa As String = "")
            obj.NumDoc = _motor.Base.Series.Numera("C", obj.Tipodoc, obj.Serie, obj.NumDoc)
            If String.IsNullOrEmpty(obj.ID) Then obj.ID = Guid.NewGuid().ToString()
            MyBase.Actualiza(obj)
        End Sub

        ''' <summary>Fills the header fields left empty from the supplier's record.</summary>
        Public Sub PreencheDadosRelacionados(ByVal doc As CmpBEDocumentoCompra)
            Dim forn = _motor.Base.Fornecedores.Edita(doc.Entidade)
            If forn Is Nothing Then Throw New Exception("O fornecedor " & doc.Entidade & " não existe.")
            If String.IsNullOrEmpty(doc.Nome) Then doc.Nome = forn.Nome
            If String.IsNullOrEmpty(doc.Morada) Then doc.Morada = forn.Morada
            If String.IsNullOrEmpty(doc.Localidade) Then doc.Localidade = forn.Localidade
            If String.IsNullOrEmpty(doc.CodigoPostal) Then doc.CodigoPostal = forn.CodigoPostal
            If String.IsNullOrEmpty(doc.LocalidadeCodigoPostal) Then doc.LocalidadeCodigoPostal = forn.LocalidadeCodigoPostal
            If String.IsNullOrEmpty(doc.NumContribuinte) Then doc.NumContribuinte = forn.NumContribuinte
            If String.IsNullOrEmpty(doc.CondPag) Then doc.CondPag = forn.CondPag
            If String.IsNullOrEmpty(doc.ModoPag) Then doc.ModoPag = forn.ModoPag
        End Sub

        Public Function CalculaDataVenc(ByVal data As Date, ByVal condPag As String, ByVal a As String, ByVal b As String) As Date
            Return DataVencimento(_motor, data, condPag)
        End Function
    End Class

    Public Class MotorContabilidade
        Public ReadOnly Property CentrosCusto As New Registos(Of CblBECentroCusto)(Function(o) {o.Ano, o.Centro})
        Public ReadOnly Property TiposRendimento As New Registos(Of CblBETipoRendimento)(Function(o) {o.TipoRendimento})
        Public ReadOnly Property ExerciciosCBL As New Exercicios
    End Class

    ''' <summary>The fiscal years open in the accounting.</summary>
    Public Class Exercicios
        Inherits Registos(Of CblBEExercicio)

        Public Sub New()
            MyBase.New(Function(o) {o.Ano})
        End Sub

        Public Function DaPrimeiroAno() As Integer
            Return Todos.Min(Function(e) e.Ano)
        End Function

        Public Function DaUltimoAno() As Integer
            Return Todos.Max(Function(e) e.Ano)
        End Function
    End Class

    Public Class MotorPagamentosRecebimentos
        Public ReadOnly Property Pendentes As Pendentes
        Public ReadOnly Property Liquidacoes As Liquidacoes
        Public ReadOnly Property TabCCorrentes As New Registos(Of CctBETabCCorrente)(Function(o) {o.Documento})
        Public ReadOnly Property OutrasRetencoes As New OutrasRetencoes

        Friend Sub New(ByVal motor As ErpBS)
            Pendentes = New Pendentes(motor)
            Liquidacoes = New Liquidacoes(motor)
        End Sub
    End Class

    ''' <summary>Pending documents, keyed by branch, module, type, series and number.</summary>
    Public Class Pendentes
        Inherits Registos(Of CctBEPendente)
        Private ReadOnly _motor As ErpBS

        Friend Sub New(ByVal motor As ErpBS)
            MyBase.New(Function(o) {"000", o.Modulo, o.Tipodoc, o.Serie, o.NumDoc})
            _motor = motor
        End Sub

        Public Overrides Sub Actualiza(ByVal obj As CctBEPendente, Optional ByVal empresa As String = "")
            If String.IsNullOrEmpty(obj.Modulo) Then obj.Modulo = "M"
            obj.NumDoc = _motor.Base.Series.Numera(obj.Modulo, obj.Tipodoc, obj.Serie, obj.NumDoc)
            If String.IsNullOrEmpty(obj.IDHistorico) Then obj.IDHistorico = Guid.NewGuid().ToString()
            MyBase.Actualiza(obj)
        End Sub

        ''' <summary>The lines' VAT summed, the due date from the document date, and the pending value from the total where unset.</summary>
        Public Sub PreencheDadosRelacionados(ByVal doc As CctBEPendente)
            doc.TotalIva = doc.Linhas.Sum(Function(l) l.ValorIva)
            If doc.DataVenc.Year < 1900 Then doc.DataVenc = doc.DataDoc
            If String.IsNullOrEmpty(doc.Moeda) Then doc.Moeda = "EUR"
            If doc.ValorPendente = 0 Then doc.ValorPendente = doc.ValorTotal
        End Sub

        ''' <summary>
        ''' The other withholdings recorded for the document's entity, on its total less VAT: a
        ''' percentage where TipoValor is 1, else the amount recorded.
        ''' </summary>
        Public Function CalculaRetencoes(ByVal valorTotal As Double, ByVal totalIva As Double, ByVal doc As CctBEPendente) As CctBEResumoRetencoes
            Dim resumo As New CctBEResumoRetencoes
            Dim incidencia = valorTotal - totalIva
            For Each r In _motor.PagamentosRecebimentos.OutrasRetencoes.Todos.Where(Function(x) String.Equals(x.Entidade, doc.Entidade, StringComparison.OrdinalIgnoreCase))
                resumo.Insere(New CctBEResumoRetencao With {.TipoRendimento = r.TipoRendimento, .Incidencia = incidencia,
                              .Valor = If(r.TipoValor = 1, Math.Round(incidencia * r.Valor / 100, 2), r.Valor)})
            Next
            Return resumo
        End Function

        ''' <summary>The pending documents of an entity, account type, currency and state up to a date.</summary>
        Public Function LstPendentesALiquidar(ByVal entidade As String, ByVal tipoEntidade As String, ByVal tipoConta As String, ByVal moeda As String, ByVal data As Date, ByVal estado As String) As StdBEColeccao(Of CctBEPendente)
            Dim lista As New StdBEColeccao(Of CctBEPendente)
            For Each p In Todos
                If String.Equals(p.Entidade, entidade, StringComparison.OrdinalIgnoreCase) AndAlso p.TipoEntidade = tipoEntidade AndAlso p.TipoConta = tipoConta _
                    AndAlso p.Moeda = moeda AndAlso p.Estado = estado AndAlso p.DataDoc <= data Then lista.Insere(Copia.Duplica(p))
            Next
            Return lista
        End Function
    End Class

    ''' <summary>Settlements, keyed by branch, type, series and number.</summary>
    Public Class Liquidacoes
        Inherits Registos(Of CctBEDocumentoLiq)
        Private ReadOnly _motor As ErpBS

        Friend Sub New(ByVal motor As ErpBS)
            MyBase.New(Function(o) {"000", o.Tipodoc, o.Serie, o.NumDoc})
            _motor = motor
        End Sub

        Public Overrides Sub Actualiza(ByVal obj As CctBEDocumentoLiq, Optional ByVal empresa As String = "")
            obj.NumDoc = _motor.Base.Series.Numera("M", obj.Tipodoc, obj.Serie, obj.NumDoc)
            MyBase.Actualiza(obj)
        End Sub

        ''' <summary>The history id of the pending document a settlement line pays; empty when there is none.</summary>
        Public Function DaIdHistPendenteLinhaLiq(ByVal linha As CctBELinhaLiq) As String
            Dim pend = _motor.PagamentosRecebimentos.Pendentes.Edita(linha.FilialOrig, linha.ModuloOrig, linha.TipoDocOrig, linha.SerieOrig, linha.NumDocOrig)
            Return If(pend Is Nothing, "", pend.IDHistorico)
        End Function

        ''' <summary>The currency and payment mode left empty, from the lines and the entity.</summary>
        Public Sub PreencheDadosRelacionados(ByVal doc As CctBEDocumentoLiq)
            If String.IsNullOrEmpty(doc.Moeda) Then doc.Moeda = doc.LinhasLiquidacao.Select(Function(l) l.MoedaDocOrig).FirstOrDefault()
            If String.IsNullOrEmpty(doc.ModoPag) AndAlso doc.TipoEntidade = "C" Then
                Dim cli = _motor.Base.Clientes.Edita(doc.Entidade)
                If cli IsNot Nothing Then doc.ModoPag = cli.ModoPag
            End If
        End Sub
    End Class

    ''' <summary>Other withholdings, keyed by entity type, entity and income type.</summary>
    Public Class OutrasRetencoes
        Inherits Registos(Of BasBEOutraRetencao)

        Public Sub New()
            MyBase.New(Function(o) {o.TipoEntidade, o.Entidade, o.TipoRendimento})
        End Sub

        Public Sub RemoveEntidade(ByVal tipoEntidade As String, ByVal entidade As String)
            For Each chave In _registos.Where(Function(r) r.Value.TipoEntidade = tipoEntidade AndAlso r.Value.Entidade = entidade).Select(Function(r) r.Key).ToList()
                _registos.Remove(chave)
            Next
        End Sub
    End Class

    Public Class MotorTesouraria
        Public ReadOnly Property MovimentoBancario As New Registos(Of TesBEMovimentoBancario)(Function(o) {o.Conta, o.Movimento, o.Numero})
    End Class

    Public Class MotorRecursosHumanos
        Public ReadOnly Property Distritos As New Registos(Of RhpBEDistrito)(Function(o) {o.Distrito})
        Public ReadOnly Property DistritoConcelhos As New Registos(Of RhpBEDistritoConcelho)(Function(o) {o.Concelho, o.Distrito})
        Public ReadOnly Property DistritoConcFreguesias As New Registos(Of RhpBEDistritoConcFreguesia)(Function(o) {o.Freguesia, o.Concelho, o.Distrito})
    End Class

    Friend Module Calculos
        ''' <summary>The date plus the days of the payment condition in the company's CondPag table.</summary>
        Friend Function DataVencimento(ByVal motor As ErpBS, ByVal data As Date, ByVal condPag As String) As Date
            Dim dias = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(motor.LigacaoEmpresa, CommandType.Text, "SELECT Dias FROM CondPag WHERE CondPag = @CondPag", New System.Data.SqlClient.SqlParameter("@CondPag", If(condPag, "")))
            Return data.AddDays(If(dias Is Nothing OrElse IsDBNull(dias), 0, CInt(dias)))
        End Function
    End Module

End Namespace
