Namespace Global.COMInterop
    ''' <summary>
    ''' BelsaLio under the name its COM callers use (COMInterop.BelsaLio.Params, ...): the same class
    ''' and the same nested enums.
    ''' </summary>
    Public Class BelsaLio
        Inherits Global.MiviTix.BelsaLio
    End Class
End Namespace
