''' <summary>
''' Does what a host of GPSDevice does: lets the user set the receiver up in GPSConfigure (port, test
''' connection, units, decimals, and the port's ConfigureComm dialog), then opens the chosen port and
''' prints the coordinates that GPSDevice raises, once in each unit system, and ends.
''' </summary>
Module Program

    Private mstrLast As String
    Private ReadOnly mobjArrived As New Threading.AutoResetEvent(False)

    Function Main() As Integer
        Application.EnableVisualStyles()
        Dim gps As New GPSDevice()

        Using dlg As New GPSConfigure()
            dlg.gobjPTGPS = gps
            Console.WriteLine("GPSConfigure: " & dlg.ShowDialog().ToString())
            dlg.gobjPTGPS = Nothing     ' unhooks the closed dialog's handlers
        End Using
        Console.WriteLine("Port " & gps.COMPortName & ": " & gps.AngularUnits.ToString & ", " & gps.DirectionalUnits.ToString &
                          ", " & gps.LinearUnits.ToString & ", " & gps.DecimalPlaces & " decimal places")

        AddHandler gps.CommPortError, Sub(s) Console.WriteLine("Port error: " & s)
        AddHandler gps.CoordinatesChanged,
            Sub(lat, lon, elev, fix)
                mstrLast = lat & " | " & lon & " | " & elev & If(fix, "", " (no fix)")
                mobjArrived.Set()
            End Sub
        If Not gps.COMPortOpen(gps.COMPortName) Then Return 1

        ' The user's choice is put back after the tour through every unit system.
        Dim chosen = New Object() {gps.AngularUnits, gps.DirectionalUnits, gps.LinearUnits}
        For Each au As GPSDevice.Angular_Units In [Enum].GetValues(GetType(GPSDevice.Angular_Units))
            For Each du As GPSDevice.Directional_Units In [Enum].GetValues(GetType(GPSDevice.Directional_Units))
                gps.AngularUnits = au
                gps.DirectionalUnits = du
                gps.LinearUnits = If(du = GPSDevice.Directional_Units.duNSEW, GPSDevice.Linear_Units.luMeters, GPSDevice.Linear_Units.luFeet)
                mobjArrived.Reset()
                If Not mobjArrived.WaitOne(5000) Then
                    Console.WriteLine("No coordinates from the receiver.")
                    gps.COMPortClose()
                    Return 1
                End If
                Console.WriteLine(au.ToString & " " & du.ToString & " " & gps.LinearUnits.ToString & ": " & mstrLast)
            Next
        Next
        gps.AngularUnits = chosen(0)
        gps.DirectionalUnits = chosen(1)
        gps.LinearUnits = chosen(2)
        gps.COMPortClose()
        Return 0
    End Function

End Module
