Imports System.Net.Sockets

<ComClass(PTSock.ClassId, PTSock.InterfaceId, PTSock.EventsId)> _
Public Class PTSock
    Implements IDisposable

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f723da61-4e8c-4b3d-ab1b-04f7f01fbea7"
    Public Const InterfaceId As String = "a275e734-c845-4218-8e73-9fa647f4a81e"
    Public Const EventsId As String = "bdd1d765-6911-46b6-be64-6447e3306a58"
#End Region

#Region "Private Vars"
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Private mSock As TcpClient = Nothing
#End Region

#Region "Methods"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Returns True also when there is no connection to close. The field is cleared on every
    ''' successful path, so a later Transmit returns False.
    ''' </summary>
    Public Function Disconnect() As Boolean
        Try
            If mSock IsNot Nothing Then
                If mSock.Connected Then
                    mSock.Client.Disconnect(False)
                    mSock.Client.Close()
                End If
                mSock.Close()
            End If
            mSock = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An empty server name or a port of zero or less is rejected without touching the current
    ''' connection. Otherwise any previous connection is dropped first. A failed connect returns
    ''' False rather than throwing.
    ''' </summary>
    Public Function Connect(Server As String, PortNumber As Integer) As Boolean
        Try
            If Server.Length <= 0 Then Return False
            If PortNumber <= 0 Then Return False
            Disconnect()
            mSock = New TcpClient

            mSock.Connect(Server, PortNumber)
            Return mSock.Connected
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Response is reset first, so it is empty whenever False is returned or no reply is requested.
    ''' Without a prior Connect the call returns False.
    ''' </summary>
    Public Function Transmit(Data As String, ReturnResponse As Boolean, ByRef Response As String) As Boolean
        Try
            Response = ""
            If Data.Length <= 0 Then Return False
            If Not mSock.Connected Then Return False
            ' ASCII encoding turns characters above 127 into question marks.
            Dim objSend() As Byte = System.Text.Encoding.ASCII.GetBytes(Data)
            Dim stream As NetworkStream = mSock.GetStream()
            stream.Write(objSend, 0, objSend.Length)

            If ReturnResponse Then
                ' New Byte(1024) holds 1025 bytes. One Read waits until some data arrives and
                ' returns at most that many bytes, so only the first part of a longer reply is
                ' returned.
                objSend = New Byte(1024) {}

                stream.Read(objSend, 0, objSend.Length)
                ' Padding NULs from the unused part of the buffer are removed before trimming.
                Response = System.Text.Encoding.ASCII.GetString(objSend).Replace(vbNullChar, "").Trim()
            End If
            stream = Nothing
            Return True
        Catch ex As Exception
            Response = ""
            Return False
        End Try
    End Function

    ' Release all resources used by this object.  
    Private Sub FreeResources(ByVal Managed As Boolean)
        Try
            If Managed Then
                Call Disconnect()
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " IDisposable Support "

    ' Releases the resources used by this code
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                Call FreeResources(True)
            End If

            ' Free your own state (unmanaged objects).
            ' Set large fields to null.
            Call FreeResources(False)
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Events"
#End Region

End Class
