' xUnit tests of PTSerial in which the test plays the device at the far end of a line opened in a
' temp folder. OpenLine collects every byte the port writes into mobjFromPort, Sent decodes them
' with SerialLine.Ansi, and mobjLine.Write sends the device's answers. The two tests that open a
' port return at once when SerialLine.RerunPrepared returns True. Dispose closes the line and
' deletes its folder.
Imports System.IO
Imports System.Reflection
Imports System.Threading

''' <summary>
''' PTSerial on a stand-in line (stubs/SerialLine): the test plays the device at the line's far end.
''' </summary>
Public Class PTSerialTests
    Implements IDisposable

    Private mstrDir As String
    Private mobjLine As SerialLine
    Private ReadOnly mobjFromPort As New List(Of Byte)

    Private Function OpenLine() As String
        mstrDir = Path.Combine(Path.GetTempPath(), "ptserial-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(mstrDir)
        mobjLine = SerialLine.Open(Path.Combine(mstrDir, "COM7"))
        ' The callback can run on another thread, so the list is locked here and in Sent.
        mobjLine.Start(Sub(data)
                           SyncLock mobjFromPort
                               mobjFromPort.AddRange(data)
                           End SyncLock
                       End Sub)
        Return mobjLine.PortPath
    End Function

    Private Function Sent() As String
        SyncLock mobjFromPort
            Return SerialLine.Ansi.GetString(mobjFromPort.ToArray())
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjLine IsNot Nothing Then mobjLine.Dispose()
        If mstrDir IsNot Nothing Then Directory.Delete(mstrDir, True)
    End Sub

    ' Settings, open, output, a Receive event with the device's reply as Input, close.
    <Fact>
    Public Sub OpenWriteAndReceiveTheDevicesReply()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using objPort As New PTSerial()
            Dim objArrived As New ManualResetEvent(False)
            AddHandler objPort.Receive, Sub() objArrived.Set()
            objPort.CommPort = OpenLine()
            objPort.Settings = "19200,e,7,2"
            objPort.PortOpen = True
            Assert.True(objPort.PortOpen)
            Assert.Equal("19200,e,7,2", objPort.Settings)
            ' Both modem lines must report True once the port is open.
            Assert.True(objPort.CTSHolding And objPort.DSRHolding)

            objPort.Output = "AT" & vbCr
            ' Polls for up to 3000 ms until the port's bytes have reached the line.
            Assert.True(SpinWait.SpinUntil(Function() Sent() = "AT" & vbCr, 3000))
            mobjLine.Write("OK" & vbCrLf)
            Assert.True(objArrived.WaitOne(3000))
            Assert.Equal("OK" & vbCrLf, objPort.Input)
            ' Reading Input empties its buffer, so a second read straight away gives an empty
            ' string.
            Assert.Equal("", objPort.Input)

            objPort.PortOpen = False
            Assert.False(objPort.PortOpen)
        End Using
    End Sub

    ' Receive waits for RThreshold bytes; NullDiscard drops NUL characters from Input.
    <Fact>
    Public Sub ReceiveWaitsForTheThresholdAndNullsAreDiscarded()
        If SerialLine.RerunPrepared(MethodBase.GetCurrentMethod()) Then Return
        Using objPort As New PTSerial()
            Dim intRaised As Integer = 0
            AddHandler objPort.Receive, Sub() Interlocked.Increment(intRaised)
            objPort.CommPort = OpenLine()
            ' A threshold of 0 is read back as 1, the lowest value kept.
            objPort.RThreshold = 0
            Assert.Equal(1, objPort.RThreshold)
            objPort.RThreshold = 4
            objPort.NullDiscard = True
            objPort.PortOpen = True

            ' Two bytes are below the threshold of 4, so no Receive may come within 400 ms.
            mobjLine.Write("AB")
            Thread.Sleep(400)
            Assert.Equal(0, intRaised)
            ' The NUL byte arrives between the letters but does not appear in Input, which reads
            ' "ABCD".
            mobjLine.Write(New Byte() {0, AscW("C"c), AscW("D"c)})
            Assert.True(SpinWait.SpinUntil(Function() intRaised > 0, 3000))
            Assert.Equal("ABCD", objPort.Input)
        End Using
    End Sub

    ' Settings text that is empty, has no commas or not four parts changes nothing; an unknown
    ' parity letter means none.
    <Fact>
    Public Sub SettingsIgnoreMalformedTextAndTakeUnknownParityAsNone()
        Using objPort As New PTSerial()
            ' A known valid value first, so each bad string below can be seen to leave it
            ' unchanged; no port is opened here.
            objPort.Settings = "4800,o,7,2"
            For Each strBad In {"", "9600", "9600,n,8"}
                objPort.Settings = strBad
                Assert.Equal("4800,o,7,2", objPort.Settings)
            Next
            objPort.Settings = "2400,x,8,1"
            Assert.Equal("2400,n,8,1", objPort.Settings)
        End Using
    End Sub
End Class
