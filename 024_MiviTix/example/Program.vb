' Drives MACPHeader end to end from a console, against sample manhole and logic files built from
' SQL scripts in the program's folder. It loads, edits, validates, saves, adds, demo-fills and
' reloads records, printing field values and the control's events. The module field Header is used
' by every helper, so Main sets it before calling any of them. Saved values are checked by
' ReadBack, which opens its own OLE DB connection to the file instead of asking the control.
Imports System.IO

''' <summary>
''' Does what 026 does with the manhole header: puts MACPHeader on a form, binds it to a manhole file
''' (made here from ManholeSample.sql, with the logic file from LogicSample.sql beside the program) and
''' carries out its jobs, printing what comes back. Options: --gps PORT (a port the dialog lists, e.g.
''' /dev/ttyUSB24) also sets the GPS port in the Configure GPS dialog and reads a fix with Get GPS (run it under stubs/GPSReceiver); --keep leaves the
''' window open at the end, with a Save button.
''' </summary>
Module Program

    Private Header As MACPHeader

    Function Main(ByVal args() As String) As Integer
        Application.EnableVisualStyles()
        Dim strDir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim strFile As String = Path.Combine(strDir, "Manholes.ptd")
        SampleData.Build(Path.Combine(strDir, "ManholeSample.sql"), strFile)
        SampleData.Build(Path.Combine(strDir, "LogicSample.sql"), Path.Combine(strDir, "PACPLogicv603.src"))

        Dim frm As New Form With {.Text = "MACPHeader example", .Size = New Size(820, 600)}
        Header = New MACPHeader With {.Dock = DockStyle.Fill}
        frm.Controls.Add(Header)
        ' Events whose field name is empty are not printed; the rest print old -> new.
        AddHandler Header.HeaderChangedEvent, Sub(f, n, o) If f <> "" Then Console.WriteLine("  HeaderChangedEvent " & f & ": '" & o & "' -> '" & n & "'")
        AddHandler Header.OnError, Sub(d, t) Console.WriteLine("  OnError " & t.ToString() & ": " & d)
        frm.Show()
        ' Lets the shown form handle pending messages before the header gets a file and a record.
        Application.DoEvents()

        Console.WriteLine("Load MHID 1 from " & strFile)
        ' The order is path, then ChangeOnID, then MHID, so the MHID assignment comes after the
        ' file is known.
        Header.DBPath = strFile
        Header.ChangeOnID = True
        Header.MHID = 1
        Print("Street", "City", "Manhole_Number", "MH_Use", "Date", "Time", "InspectionLevel", "Rim_to_Invert", "Northing", "Easting", "Elevation", "Crew_Code")
        Console.WriteLine("  fields: " & Header.Fields.Count & ", read-only: " & Header.ReadOnly & ", changed: " & Header.HeaderChanged)

        Console.WriteLine("Edit: City by the host, Rim to Invert 250 ft typed by the user")
        Header.Fields("City").Data = "Shelbyville"
        Dim txtRim As TextBox = DirectCast(Find("txtRimToInvert"), TextBox)
        ' Setting Text in code leaves Modified false, so it is set by hand to count as a user
        ' edit.
        txtRim.Text = "250"
        txtRim.Modified = True
        ' ValidateFields returning True means a field failed; FocusedTag then names the field that
        ' got the focus.
        Console.WriteLine("  validate level 1: " & If(Header.ValidateFields(False), "invalid at " & FocusedTag(), "valid"))
        Print("City", "Rim_to_Invert")

        ' Level index 1 is validated, then index 0 is restored before the save.
        DirectCast(Find("cboInspectionLevel"), ComboBox).SelectedIndex = 1
        Console.WriteLine("  validate level 2: " & If(Header.ValidateFields(False), "invalid at " & FocusedTag(), "valid"))
        DirectCast(Find("cboInspectionLevel"), ComboBox).SelectedIndex = 0

        Dim intID As Integer
        ' Save fills intID through its ByRef argument, and ReadBack uses that ID.
        Console.WriteLine("Save: " & Header.Save(intID) & ", MHID " & intID & ", changed: " & Header.HeaderChanged)
        Console.WriteLine("  City in the file: " & ReadBack(strFile, intID, "City") & ", Rim_to_Invert: " & ReadBack(strFile, intID, "Rim_to_Invert"))
        Console.WriteLine("Naming convention: " & Header.ResolveNamingConvention())

        Header.AddNew()
        Console.WriteLine("Add new: MHID " & Header.MHID)
        Print("Street", "MH_Use", "InspectionLevel")
        Console.WriteLine("  validate: " & If(Header.ValidateFields(False), "invalid at " & FocusedTag(), "valid"))
        Header.DemoFill(False)
        Console.WriteLine("Demo fill:")
        Print("Street", "City", "Manhole_Number", "MH_Use", "Cover_Shape", "Surveyed_By")
        Console.WriteLine("  validate: " & If(Header.ValidateFields(False), "invalid at " & FocusedTag(), "valid"))
        Console.WriteLine("  save: " & Header.Save(intID) & ", MHID " & intID)

        Header.LoadFirst()
        Console.WriteLine("Load first: MHID " & Header.MHID)
        Print("Street", "City")

        ' IndexOf gives -1 when --gps is absent, and a port must follow it, so a trailing --gps
        ' skips the GPS steps.
        Dim intGPS As Integer = Array.IndexOf(args, "--gps")
        If intGPS >= 0 AndAlso intGPS + 1 < args.Length Then
            Console.WriteLine("Configure GPS: port " & args(intGPS + 1))
            Dim tsp As ToolStrip = DirectCast(Find("tspGPS"), ToolStrip)
            ' A WinForms Timer ticks on the UI thread, even inside a modal loop. Started before
            ' the click, it finds the GPSConfigure window, stops itself so it acts once, enters
            ' the port and presses OK.
            Dim tmr As New Timer With {.Interval = 300}
            AddHandler tmr.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        If f.GetType().Name = "GPSConfigure" Then
                            tmr.Stop()
                            f.Controls.Find("cboCOMPorts", True)(0).Text = args(intGPS + 1)
                            DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                            Exit For
                        End If
                    Next
                End Sub
            tmr.Start()
            tsp.Items("tspbConfigureGPS").PerformClick()
            tsp.Items("tspbGetGPS").PerformClick()
            Console.WriteLine("Get GPS:")
            Print("Easting", "Northing", "Elevation")
            Console.WriteLine("  shown: " & Find("txtGPSX").Text & " | " & Find("txtGPSY").Text & " | " & Find("txtGPSZ").Text)
        End If

        If args.Contains("--keep") Then
            ' The host's Save for what is edited in the window; prints the dates as the file holds them.
            Dim cmdSave As New Button With {.Text = "Save", .Dock = DockStyle.Bottom}
            AddHandler cmdSave.Click, Sub() Console.WriteLine("Save: " & Header.Save(intID) & ", MHID " & intID & ", in the file Date '" & ReadBack(strFile, intID, "Date") & "', Date_Cleaned '" & ReadBack(strFile, intID, "Date_Cleaned") & "'")
            frm.Controls.Add(cmdSave)
            ' Application.Run blocks until the window closes; without --keep the form closes at
            ' once.
            Application.Run(frm)
        Else
            frm.Close()
        End If
        Return 0
    End Function

    Private Sub Print(ByVal ParamArray astrNames() As String)
        For Each strName In astrNames
            ' A name the Fields lookup returns Nothing for prints "(no field)"; Data that is
            ' Nothing prints as an empty string.
            Dim objField As Field = Header.Fields(strName)
            Console.WriteLine("  " & strName & " = " & If(objField Is Nothing, "(no field)", "'" & Convert.ToString(objField.Data) & "'"))
        Next
    End Sub

    Private Function Find(ByVal strName As String) As Control
        Return Header.Controls.Find(strName, True)(0)
    End Function

    ''' <summary>The Tag (column) of the field that ValidateFields sent the focus to.</summary>
    Private Function FocusedTag() As String
        Dim ctl As Control = Header
        ' Follows ActiveControl down nested containers to the innermost focused control. If
        ' nothing below Header has focus, or that control has no Tag, it reports "(no field)".
        While TypeOf ctl Is ContainerControl AndAlso DirectCast(ctl, ContainerControl).ActiveControl IsNot Nothing
            ctl = DirectCast(ctl, ContainerControl).ActiveControl
        End While
        Return If(ctl Is Header OrElse ctl.Tag Is Nothing, "(no field)", ctl.Tag.ToString())
    End Function

    Private Function ReadBack(ByVal strFile As String, ByVal intID As Integer, ByVal strColumn As String) As String
        ' Reads one column of one manhole straight from the file. The column name is bracketed
        ' into the SQL, and the ID is passed as a positional parameter. No row or a NULL value
        ' comes back as an empty string.
        Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
            conn.Open()
            Using cmd As New OleDb.OleDbCommand("SELECT [" & strColumn & "] FROM Manholes WHERE MHID = ?", conn)
                cmd.Parameters.AddWithValue("MHID", intID)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

End Module
