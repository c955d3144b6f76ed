Imports BasBE100

Namespace DebDirecto
    ''' <summary>
    ''' Client with direct-debit user fields on top of the base client. Each property reads or
    ''' writes the CDU_ field named in its decoration, converting Valor to the property's type on
    ''' reading.
    ''' </summary>
    Public Class Cliente
        Inherits _Cliente


        ''' <summary>
        ''' The field key before "as" repeats the Item key used by the getter and setter below, and
        ''' the text after it repeats the property name, so any rename must change all three
        ''' together.
        ''' </summary>
        <Decoration("CDU_AcordoDebDirecto as AcordoDebitoDirecto")>
        Public Property AcordoDebitoDirecto() As Boolean
            Get
                ' Visual Basic converts the untyped Valor to Boolean implicitly on return; the
                ' setter stores the Boolean as given.
                Return _obj.CamposUtil.Item("CDU_AcordoDebDirecto").Valor
            End Get
            Set(ByVal value As Boolean)
                _obj.CamposUtil.Item("CDU_AcordoDebDirecto").Valor = value
            End Set
        End Property

        ''' <summary>
        ''' This flag lives in its own user field, separate from CDU_AcordoDebDirecto, so setting
        ''' one flag leaves the other unchanged.
        ''' </summary>
        <Decoration("CDU_ProcessarDebDirecto as ProcessarDebDirecto")>
        Public Property ProcessarDebDirecto() As Boolean
            Get
                Return _obj.CamposUtil.Item("CDU_ProcessarDebDirecto").Valor
            End Get
            Set(ByVal value As Boolean)
                _obj.CamposUtil.Item("CDU_ProcessarDebDirecto").Valor = value
            End Set
        End Property

        <Decoration("CDU_NumAutorizacao as NumAutorizacao")>
        Public Property NumAutorizacao() As String
            Get
                Return _obj.CamposUtil.Item("CDU_NumAutorizacao").Valor
            End Get
            Set(ByVal value As String)
                _obj.CamposUtil.Item("CDU_NumAutorizacao").Valor = value
            End Set
        End Property

        <Decoration("CDU_DataAutorizacao as DataAutorizacao")>
        Public Property DataAutorizacao() As Date
            Get
                ' Valor is converted implicitly to Date on return, the same way the Boolean and
                ' String properties convert it.
                Return _obj.CamposUtil.Item("CDU_DataAutorizacao").Valor
            End Get
            Set(ByVal value As Date)
                _obj.CamposUtil.Item("CDU_DataAutorizacao").Valor = value
            End Set
        End Property

    End Class
End Namespace
