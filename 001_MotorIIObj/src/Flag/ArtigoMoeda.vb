Namespace Flag
    ''' <summary>
    ''' Flag price record. It adds nothing to the base one.
    ''' </summary>
    Public Class ArtigoMoeda
        Inherits _ArtigoMoeda
    End Class
End Namespace
