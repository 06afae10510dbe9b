' A caller's part of MiviTix.Overlay (021): it detects an overlay unit through GOB, on a unit
' stand-in (stubs/OverlayUnits) at a serial port named COMn in the working folder, writes a title
' and a page of text, reads the footage counter as it moves and a sensor, and releases the unit.
' Usage: OverlayExample.exe [UNIT ...]   (Pii PODActive PODPassive VL2000 VL3000 VL5000 VT150 XBob4 iPek
' MIRAVEL Rausch K2 ProData ISTOSD, or All)
Imports System.Threading

Module Program

    ReadOnly UnitNames As String() = {"PII", "PODACTIVE", "PODPASSIVE", "VL2000", "VL3000", "VL5000", "VT150", "XBOB4", "IPEK", "MIRAVEL", "RAUSCH", "K2", "PRODATA", "ISTOSD"}

    Function Main(ByVal args As String()) As Integer
        ' The serial line needs the modem-control preload and code page 1252 in this process.
        If Not SerialLine.ProcessPrepared Then
            Dim psi As New ProcessStartInfo("mono", """" & GetType(Program).Assembly.Location & """ " & String.Join(" ", args))
            psi.UseShellExecute = False
            SerialLine.Prepare(psi.EnvironmentVariables)
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
                Return p.ExitCode
            End Using
        End If

        Dim units As String() = If(args.Length > 0, args, New String() {"PII", "PODActive", "PODPassive", "VL2000", "VL3000", "VL5000", "VT150", "XBob4", "iPek", "MIRAVEL", "Rausch", "K2", "ProData", "ISTOSD", "All"})
        Dim failed As Integer = 0
        For Each name As String In units
            If Not Run(name) Then failed += 1
        Next
        Return failed
    End Function

    Function Run(ByVal name As String) As Boolean
        Dim all As Boolean = name.ToUpper = "ALL"
        ' "All": a VT150 stand-in, the last of these types that GetOverlay tries when given all types (OverlayTypes.None).
        Dim unitName As String = If(all, "VT150", name)
        Dim type As IGOB.OverlayTypes = If(all, IGOB.OverlayTypes.None, CType([Enum].Parse(GetType(IGOB.OverlayTypes), unitName, True), IGOB.OverlayTypes))
        Dim port As String = "COM" & (11 + Array.IndexOf(UnitNames, unitName.ToUpper))

        Console.WriteLine("== " & name & " (stand-in on " & port & ")")
        Using unit As OverlayUnit = OverlayUnit.Open(unitName, port)
            Dim finder As New GOB
            AddHandler finder.DetectionError, Sub(e, o, p, info) Console.WriteLine("   detection: " & e.ToString & " " & o.ToString & " " & p & " " & info)
            Dim overlay As IGOB = finder.GetOverlay(port, type)
            If overlay Is Nothing Then
                Console.WriteLine("   not found")
                Return False
            End If
            Console.WriteLine("   found " & overlay.Type.ToString & ", version """ & overlay.Version & """ on " & overlay.Port)

            overlay.GroutPressure.MaxValue = 100
            overlay.TitleInfo.Text = "MH-12 to MH-13"
            overlay.TitleInfo.Position = ITitle.TextPosition.Top Or ITitle.TextPosition.Center
            overlay.Style = IGOB.OverlayStyle.TitleOnly
            overlay.Refresh(IDataRow.ValueType.Normal, True)
            Thread.Sleep(1500)
            Console.WriteLine("   title on the unit: " & unit.ScreenText.Trim)
            overlay.Clear()

            overlay.Style = IGOB.OverlayStyle.Labels Or IGOB.OverlayStyle.FootageOnly
            overlay.Data.Add("Main St, 8 in VCP")
            overlay.Data.Add("Inspector J. Smith")
            overlay.Refresh(IDataRow.ValueType.Normal, True)
            Thread.Sleep(1500)
            Console.WriteLine("   page on the unit:")
            For Each line As String In unit.ScreenText.Split(ControlChars.Lf)
                Console.WriteLine("     | " & line)
            Next

            overlay.Location = 12.5F
            Thread.Sleep(600)
            Console.WriteLine("   counter preset to 12.5, unit holds " & unit.Counter.ToString("0.00"))
            Dim first As Single = overlay.Location
            Thread.Sleep(1500)
            Console.WriteLine("   counter " & first.ToString("0.0") & " then " & overlay.Location.ToString("0.0"))

            If overlay.GroutPressure.Enabled Then
                overlay.GroutPressure.Record = True
                Thread.Sleep(1500)
                Console.WriteLine("   pressure " & overlay.GroutPressure.ValueString & " (unit " & unit.Pressure.ToString("0.0") & ")")
            Else
                Console.WriteLine("   pressure: not on this unit")
            End If

            ' Calls of a unit class of its own.
            If TypeOf overlay Is MIRAVEL Then
                Dim miravel As MIRAVEL = CType(overlay, MIRAVEL)
                miravel.StatusLineMove(MIRAVEL.FieldDisplay.TimeWindow, 100, 20)
                miravel.StatusLineEnable(MIRAVEL.FieldDisplay.TimeWindow, True)
                miravel.ResetOverlay()
                Dim place As Integer() = CType(unit, MiravelUnit).FieldPlaces(&H60)
                Console.WriteLine("   clock field at " & place(0) & "," & place(1) & "; overlay reset")
            ElseIf TypeOf overlay Is ISTOSD Then
                CType(overlay, ISTOSD).ToggleBorder()
                CType(overlay, ISTOSD).SendCounterMenu()
                Console.WriteLine("   border toggled, counter menu opened: " & (CType(unit, IstOsdUnit).Menus.Count = 1).ToString)
            End If

            overlay.ReleaseObject()
            Console.WriteLine("   released")
        End Using
        Return True
    End Function

End Module
