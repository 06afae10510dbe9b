' Defines an Exception subclass that adds a Type property classifying the failure. Its
' constructors pass the message, inner exception or serialization data to the base class and then
' record the type, and the parameterless constructor leaves Type at None.
Namespace PT.Media
Public Class PriroDorException
    Inherits Exception
    ''' <summary>
    ''' The values above None are distinct powers of two, so several categories can be OR-ed
    ''' together, e.g. DirectShow Or Codec gives 17.
    ''' </summary>
    Public Enum ExceptionType
        None = 0
        DirectShow = 1
        Bridge = 2
        MediaType = 4
        Source = 8
        Codec = 16
    End Enum
    Public Property Type() As ExceptionType
    Public Sub New()

    End Sub
    Public Sub New(ByVal message As String, ByVal Type As ExceptionType)
        MyBase.New(message)
        Me.Type = Type
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception, ByVal Type As ExceptionType)
        MyBase.New(message, inner)
        Me.Type = Type
    End Sub
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext, ByVal Type As ExceptionType)
        MyBase.New(info, context)
        Me.Type = Type
    End Sub
End Class
End Namespace
