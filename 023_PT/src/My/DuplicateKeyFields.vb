' Holds one named set of duplicate-key field lists, with a separate string collection each for
' main, manhole and lateral fields. The collections start out empty rather than Nothing. Each
' setter stores the caller's collection reference itself, not a copy, so later edits the caller
' makes through that reference show up here too.
Namespace My
Public Class DuplicateKeyFields
    Private mstrName As String = ""
    ''' <summary>
    ''' Created at construction so callers can Add to a property straight away without assigning a
    ''' collection first; assigning Nothing through a setter removes that guarantee.
    ''' </summary>
    Private mscMainKeyFields As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection
    Private mscMHKeyFields As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection
    Private mscLateralKeyFields As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(value As String)
            mstrName = value
        End Set
    End Property

    Public Property DuplicateKeyMainFields() As System.Collections.Specialized.StringCollection
        Get
            Return mscMainKeyFields
        End Get
        Set(value As System.Collections.Specialized.StringCollection)
            mscMainKeyFields = value
        End Set
    End Property

    Public Property DuplicateKeyMHFields() As System.Collections.Specialized.StringCollection
        Get
            Return mscMHKeyFields
        End Get
        Set(value As System.Collections.Specialized.StringCollection)
            mscMHKeyFields = value
        End Set
    End Property

    Public Property DuplicateKeyLateralFields() As System.Collections.Specialized.StringCollection
        Get
            Return mscLateralKeyFields
        End Get
        Set(value As System.Collections.Specialized.StringCollection)
            mscLateralKeyFields = value
        End Set
    End Property
End Class
End Namespace
