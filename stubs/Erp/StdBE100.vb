' Stand-in for the ERP's common entity library (StdBE100): user fields, line collections, query
' results and the enums the project names. The ERP itself cannot be had here; this is not it.
Imports System.Reflection

Namespace StdBE100

    ''' <summary>A user field (CDU_...): its name and value, Nothing (empty) until set.</summary>
    Public Class StdBECampo
        Public Property Nome As String
        Public Property Valor As Object
    End Class

    ''' <summary>User fields by name. Reading a name not set yet gives an empty field.</summary>
    Public Class StdBECampos
        Implements ICloneable

        Private ReadOnly _campos As New Dictionary(Of String, StdBECampo)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal nome As String) As StdBECampo
            Get
                Dim campo As StdBECampo = Nothing
                If Not _campos.TryGetValue(nome, campo) Then
                    campo = New StdBECampo With {.Nome = nome}
                    _campos(nome) = campo
                End If
                Return campo
            End Get
            Set(ByVal value As StdBECampo)
                _campos(nome) = value
            End Set
        End Property

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim nova As New StdBECampos
            For Each par In _campos
                nova._campos(par.Key) = New StdBECampo With {.Nome = par.Value.Nome, .Valor = par.Value.Valor}
            Next
            Return nova
        End Function
    End Class

    ''' <summary>A list of lines, numbered from 1 as the ERP numbers them.</summary>
    Public Class StdBEColeccao(Of T)
        Implements IEnumerable(Of T), ICloneable

        Private ReadOnly _itens As New List(Of T)

        Public Sub Insere(ByVal item As T)
            _itens.Add(item)
        End Sub

        Public ReadOnly Property NumItens As Integer
            Get
                Return _itens.Count
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _itens.Count
            End Get
        End Property

        Public Function GetEdita(ByVal indice As Integer) As T
            Return _itens(indice - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _itens.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _itens.GetEnumerator()
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim nova = CType(Activator.CreateInstance(Me.GetType()), StdBEColeccao(Of T))
            For Each item In _itens
                nova._itens.Add(Copia.Duplica(item))
            Next
            Return nova
        End Function
    End Class

    ''' <summary>Rows returned by the engine's Consulta, read from a current row.</summary>
    Public Class StdBELista
        Private ReadOnly _tabela As DataTable
        Private _linha As Integer

        Public Sub New(ByVal tabela As DataTable)
            _tabela = tabela
        End Sub

        Public Function Vazia() As Boolean
            Return _tabela.Rows.Count = 0
        End Function

        Public Sub Inicio()
            _linha = 0
        End Sub

        Public Function Valor(ByVal coluna As Object) As Object
            Return _tabela.Rows(_linha)(coluna)
        End Function
    End Class

    ''' <summary>A transaction context handed to the platform; it carries nothing here.</summary>
    Public Class StdBETransaccao
    End Class

    Public Class StdBETipos
        Public Enum EnumTipoPlataforma
            tpEmpresarial = 0
            tpProfissional = 1
        End Enum

        Public Enum EnumTipoOperLog
            Inserir = 0
            Alterar = 1
            Remover = 2
        End Enum

        Public Enum EnumGlobalCultures
            gcTodassAssemblys = 0
        End Enum
    End Class

    ''' <summary>Copies an entity as a load from the database would: fields, user fields and lines.</summary>
    Friend Module Copia
        Private ReadOnly Clonar As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic)

        Friend Function Duplica(Of T)(ByVal origem As T) As T
            If origem Is Nothing OrElse TypeOf origem Is String OrElse origem.GetType().IsValueType Then Return origem
            Dim nova As Object = Clonar.Invoke(origem, Nothing)
            For Each campo In origem.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                Dim valor = TryCast(campo.GetValue(origem), ICloneable)
                If valor IsNot Nothing AndAlso Not TypeOf valor Is String Then campo.SetValue(nova, valor.Clone())
            Next
            Return CType(nova, T)
        End Function
    End Module

End Namespace

Namespace StdPlatBE100
    Public Class StdBETipos
        Public Enum EnumTabelaAnexos
            DocumentosVenda = 1
        End Enum
    End Class
End Namespace
