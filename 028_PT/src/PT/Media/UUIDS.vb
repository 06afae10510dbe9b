' Shared read-only GUIDs for one video major type, one format type and three video subtypes. The
' private constructor keeps the class from being instantiated.
Namespace PT.Media
Friend NotInheritable Class UUIDS
    Public Shared ReadOnly MajorTypeVideo As New Guid("{73646976-0000-0010-8000-00AA00389B71}") 'vids
    Public Shared ReadOnly FormatTypeVideoInfo As New Guid("{05589f80-c356-11ce-bf01-00aa0055595a}") 'VIDEOINFOHEADER
    Public Shared ReadOnly SubTypeYUY2 As New Guid("{32595559-0000-0010-8000-00AA00389B71}")
    Public Shared ReadOnly SubTypeY800 As New Guid("{30303859-0000-0010-8000-00AA00389B71}")
    Public Shared ReadOnly SubTypeBY8 As New Guid("{20385942-0000-0010-8000-00AA00389B71}")

    Private Sub New()
    End Sub
End Class
End Namespace
