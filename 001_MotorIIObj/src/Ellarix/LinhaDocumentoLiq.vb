Namespace Ellarix
    ''' <summary>
    ''' Ellarix variant of the liquidation line. It adds nothing to the base line.
    ''' </summary>
    Public Class LinhaDocumentoLiq
        Inherits _LinhaDocumentoLiq
    End Class
End Namespace
