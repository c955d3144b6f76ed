Namespace Flag
    ''' <summary>
    ''' Flag sales document: the base header with its lines as an array.
    ''' </summary>
    Public Class DocumentoVenda
        Inherits _DocumentoVenda

        Private _linhas As LinhaDocumentoVenda()

        Public Property Linhas() As LinhaDocumentoVenda()
            Get
                Return _linhas
            End Get
            Set(ByVal value As LinhaDocumentoVenda())
                _linhas = value
            End Set
        End Property

        ''' <summary>
        ''' Hands back the ERP document with the lines of Linhas inserted, once, so the caller can
        ''' save it as it is.
        ''' </summary>
        Public Overloads Function getObj(ByVal motor As ErpBS100.ErpBS) As VndBE100.VndBEDocumentoVenda
            If _linhas IsNot Nothing AndAlso Me._obj.Linhas.NumItens = 0 Then
                For Each l As LinhaDocumentoVenda In _linhas
                    Me._obj.Linhas.Insere(l._GetObj())
                Next
            End If
            Return Me._obj
        End Function

    End Class
End Namespace
