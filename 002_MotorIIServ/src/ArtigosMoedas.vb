''' <summary>
''' Price records are always read for EUR and unit "UN", so prices stored under another base
''' unit are not reached by GetOne.
''' </summary>
Public Class ArtigosMoedas
    Inherits GlobalConfig

    Public Sub Add(obj As BasBE100.BasBEArtigoMoeda)
        MotorPRI.Base.ArtigosPrecos.Actualiza(obj)
    End Sub

    Public Function GetOne(artigo As String) As BasBE100.BasBEArtigoMoeda
        Return MotorPRI.Base.ArtigosPrecos.Edita(artigo, "EUR", "UN")
    End Function

    Public Class Flag
        Inherits ArtigosMoedas

        Public Overloads Sub Add(obj As MotorIIObj.Ellarix.ArtigoMoeda)
            MyBase.Add(obj.getObj())
        End Sub

        Public Overloads Function GetOne(artigo As String) As BasBE100.BasBEArtigoMoeda
            Return MyBase.GetOne(artigo)
        End Function

        Public Overloads Sub Add(obj As MotorIIObj.Flag.ArtigoMoeda, p As MotorIIObj.Permissao)
            MyBase.Add(obj.getObj())
        End Sub

        ''' <summary>
        ''' The EUR/"UN" price record as a Flag object, or Nothing when the item has none.
        ''' </summary>
        Public Overloads Function GetOne(artigo As String, p As MotorIIObj.Permissao) As MotorIIObj.Flag.ArtigoMoeda
            Dim reg As BasBE100.BasBEArtigoMoeda = MyBase.GetOne(artigo)
            If reg Is Nothing Then Return Nothing
            Return New MotorIIObj.Flag.ArtigoMoeda With {.Artigo = reg.Artigo, .Moeda = reg.Moeda, .Unidade = reg.Unidade,
                .PVP1 = reg.PVP1, .PVP2 = reg.PVP2, .PVP3 = reg.PVP3, .PVP4 = reg.PVP4, .PVP5 = reg.PVP5, .PVP6 = reg.PVP6}
        End Function

        ''' <summary>
        ''' Saves the record over the stored one with the same item, currency and unit.
        ''' </summary>
        Public Sub Editar(obj As MotorIIObj.Flag.ArtigoMoeda, p As MotorIIObj.Permissao)
            MyBase.Add(obj.getObj())
        End Sub

    End Class
End Class
