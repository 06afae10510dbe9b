' Converts audio and video codec settings to and from colon-separated text. The ToString functions
' write numeric fields in a fixed order. The FromString functions split on colons, pick a concrete
' codec class from the format field at position 3, and assign the other fields back through the
' interface. An unknown format or any parse failure yields Nothing rather than an exception.
Imports System.Collections.Generic

Namespace PT.Media
Public Class HelperFunctions

    Public Shared Shadows Function IVideoCodecToString(ByVal Codec As IVideoCodec) As String
        If Codec Is Nothing Then
            Return ""
        End If

        With Codec
            ' Field order is bitrate:formatIndex:codecIndex:format:frameRate, so a new AVIVideo
            ' gives 0:-1:-1:n:0, where n is the AVI enum value.
            Return .Bitrate & ":" & .CurrentCodecFormatIndex & ":" & .CurrentCodecIndex & ":" & .Format & ":" & .FrameRate
        End With
    End Function

    Public Shared Shadows Function IVideoCodecFromString(ByVal ToString As String) As IVideoCodec
        Dim arr As List(Of String) = Nothing
        Dim retcodec As IVideoCodec = Nothing

        Try
            If String.IsNullOrEmpty(ToString) Then
                Return Nothing
            End If

            ' Fewer than five parts are rejected, and any parts beyond the fifth are ignored.
            arr = New List(Of String)(ToString.Split(":"c))
            If arr.Count < 5 Then
                Return Nothing
            End If

            ' The text field is compared numerically with the enum values. A non-numeric format
            ' field throws and ends in Nothing through the catch.
            Select Case arr(3)
                Case VideoFormat.AVI
                    retcodec = New AVIVideo()
                Case VideoFormat.Thrivx
                    retcodec = New ThrivxVideo()
                Case VideoFormat.VitecMPEG1
                    retcodec = New VitecMPEG1Video()
                Case VideoFormat.VitecMPEG2
                    retcodec = New VitecMPEG2Video()
                Case VideoFormat.WindowsMedia
                    retcodec = New WindowsMediaVideo()
                Case VideoFormat.WebMVP8
                    retcodec = New WebMVideo()
                Case VideoFormat.MJPEG
                    retcodec = New MJPEGVideo()
                Case VideoFormat.H264
                    retcodec = New H264Video()
                Case Else
                    Return Nothing
            End Select

            With retcodec
                ' Values go through the interface, so for AVIVideo they land in private obsolete
                ' stubs.
                .Bitrate = CInt(arr(0))
                .CurrentCodecFormatIndex = CInt(arr(1))
                .CurrentCodecIndex = CInt(arr(2))
                .FrameRate = CSng(arr(4))
            End With

            Return retcodec

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Shadows Function IAudioCodecToString(ByVal Codec As IAudioCodec) As String
        If Codec Is Nothing Then
            Return ""
        End If

        With Codec
            ' Audio adds frequency and mode, giving six fields:
            ' bitrate:formatIndex:codecIndex:format:frequency:mode.
            Return .Bitrate & ":" & .CurrentCodecFormatIndex & ":" & .CurrentCodecIndex & ":" & .Format & ":" & .Frequency & ":" & .Mode
        End With
    End Function

    Public Shared Shadows Function IAudioCodecFromString(ByVal ToString As String) As IAudioCodec
        Dim arr As List(Of String) = Nothing
        Dim retcodec As IAudioCodec = Nothing

        Try
            If String.IsNullOrEmpty(ToString) Then
                Return Nothing
            End If

            arr = New List(Of String)(ToString.Split(":"c))
            ' Exactly the six-field layout written by IAudioCodecToString is needed; shorter
            ' strings give Nothing.
            If arr.Count < 6 Then
                Return Nothing
            End If

            Select Case arr(3)
                Case AudioFormat.MP3
                    retcodec = New MP3Audio()
                Case AudioFormat.Thrivx
                    retcodec = New ThrivxAudio()
                Case AudioFormat.VitecAudio
                    retcodec = New VitecAudio()
                Case AudioFormat.WAV
                    retcodec = New WavAudio()
                Case AudioFormat.WindowsMedia
                    retcodec = New WindowsMediaAudio()
                Case AudioFormat.Vorbis
                    retcodec = New VorbisAudio()
                Case AudioFormat.AAC
                    retcodec = New AACAudio()
                Case Else
                    Return Nothing
            End Select

            With retcodec
                ' CUInt throws on a negative or non-numeric part, which the catch turns into
                ' Nothing. For AACAudio the Bitrate setter only stores the value, since a new
                ' instance has no filter attached.
                .Bitrate = CUInt(arr(0))
                .CurrentCodecFormatIndex = CInt(arr(1))
                .CurrentCodecIndex = CInt(arr(2))
                .Frequency = CUInt(arr(4))
                .Mode = CUInt(arr(5))
            End With

            Return retcodec

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
End Namespace
