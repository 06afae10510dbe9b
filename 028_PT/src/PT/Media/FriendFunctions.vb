' Shared helpers for turning this library's enum values into usable objects and text. One maps the
' PT.Media.ImageFormat enum onto System.Drawing ImageFormat objects. The other reads an enum
' member's Description attribute to use as display text.
Imports System.ComponentModel
Imports System.Drawing.Imaging

Namespace PT.Media
''' <summary>
''' Contains the members that are used by the inherited classes.
''' </summary>
Friend Class FriendFunctions

    '''<summary>
    '''Returns the corresponding ImageFormat object to the members of the ImageFormat enum.
    '''</summary>
    <DebuggerStepThrough()> Friend Shared Function ImageFormatObject _
    (ByVal Format As ImageFormat) As Drawing.Imaging.ImageFormat

        Try
            ' Any unmatched value, including a number outside the enum, maps to Bmp, so callers
            ' always get a format.
            Select Case Format
                Case PT.Media.ImageFormat.Bmp
                    Return Drawing.Imaging.ImageFormat.Bmp

                Case PT.Media.ImageFormat.Gif
                    Return Drawing.Imaging.ImageFormat.Gif

                Case PT.Media.ImageFormat.Jpeg
                    Return Drawing.Imaging.ImageFormat.Jpeg

                Case PT.Media.ImageFormat.Png
                    Return Drawing.Imaging.ImageFormat.Png

                Case PT.Media.ImageFormat.Tiff
                    Return Drawing.Imaging.ImageFormat.Tiff

                Case PT.Media.ImageFormat.Wmf
                    Return Drawing.Imaging.ImageFormat.Wmf

                Case Else
                    Return Drawing.Imaging.ImageFormat.Bmp
            End Select

        Catch ex As Exception
            Return Drawing.Imaging.ImageFormat.Bmp
        End Try
    End Function

    <DebuggerStepThrough()> Public Shared Function GetEnumDescription(ByVal en As [Enum]) As String
        Dim t As Type = en.GetType()
        ' A combined flags value such as "A, B", or an undefined number, names no member. The
        ' lookup then finds nothing, and the plain ToString text is returned.
        Dim members As Reflection.MemberInfo() = t.GetMember(en.ToString())
        If members IsNot Nothing AndAlso members.Length > 0 Then
            Dim attributes() As Object = _
                members(0).GetCustomAttributes(GetType(DescriptionAttribute), False)
            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                Return DirectCast(attributes(0), DescriptionAttribute).Description
            End If
        End If
        Return en.ToString()
    End Function
End Class
End Namespace
