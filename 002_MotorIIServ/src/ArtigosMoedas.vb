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

    End Class
End Class
