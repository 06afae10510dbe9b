''' <summary>
''' Lets a control expose its associated Label through one read-write property.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend Interface ILabeledControl
    Property ReleatedLabel() As System.Windows.Forms.Label
End Interface
