''' <summary>
''' Holds a shared registration-code format string visible only inside this assembly.
''' </summary>
Friend Class GalviTor

    Friend Const fcRegCode As String = "XXXX-XXXX"

End Class
