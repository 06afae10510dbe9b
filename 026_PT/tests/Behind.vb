Imports System.Runtime.Serialization
Imports Microsoft.Win32

''' <summary>
''' The tests' way behind the licence gate: the main window made without its constructor (which
''' runs the gate and ends an unlicensed program), its declared field values set, then the rest of
''' its start run (InitializeComponent, Load). Also: a template library of the tests' own, and a
''' timer that answers the modal dialogs a job opens.
''' </summary>
Friend Module Behind
    Friend Const CommonFiles As String = "/usr/local/share/CommonFiles"
    Private Const Prefs As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Northwind Systems\LorriLia Scan\Prefs\"

    Friend Function Member(Of T)(obj As Object, name As String) As T
        Dim ty As Type = obj.GetType()
        While ty IsNot Nothing
            Dim f = ty.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(obj), T)
            Dim p = ty.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(obj), T)
            ty = ty.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    Friend Sub SetField(obj As Object, name As String, value As Object)
        obj.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(obj, value)
    End Sub

    Friend Function Invoke(obj As Object, name As String, ParamArray args As Object()) As Object
        Dim m = obj.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Return m.Invoke(obj, args)
    End Function

    ''' <summary>The main window behind the gate, loaded (not shown unless asked).</summary>
    Friend Function MainWindow(Optional show As Boolean = False) As RalnoVo
        Dim w = DirectCast(FormatterServices.GetUninitializedObject(GetType(RalnoVo)), RalnoVo)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(w, Nothing)
        For Each name In {"mstrTempAttachmentPath", "mstrCameraDirectionField", "mstrDetailClockFieldFocus", "mstrLastDigiSewerScannerFolder", "mstrTempIPFPath", "mstrBlendInspectionDataPath", "mstrBlendTargetImageFolder"}
            SetField(w, name, "")
        Next
        For Each name In {"mbolIgnoreSizeSave", "mbolDownStream", "mbolOKtoClose"}
            SetField(w, name, True)
        Next
        SetField(w, "menuInspectionType", 2)
        Invoke(w, "InitializeComponent")
        If show Then w.Show()
        Invoke(w, "RalnoVo_Load", w, EventArgs.Empty)
        Application.DoEvents()
        Return w
    End Function

    ''' <summary>A library of one template (a copy of the installed NASSCOv6 template) registered under Name.</summary>
    Friend Function NewLibrary(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "prisma-tests", name)
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Dim file = Path.Combine(dir, name & ".ptm")
        IO.File.Copy(Path.Combine(CommonFiles, "LorriLia Templates", "NASSCOv6.ptm"), file)
        Registry.SetValue(Prefs & name, "TemplateLocation", file)
        Return file
    End Function

    Friend Sub DropLibrary(name As String)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Northwind Systems\LorriLia Scan\Prefs\" & name, False)
    End Sub

    ''' <summary>Runs Job while a timer answers each modal dialog it opens with Answer. A modal box that
    ''' opens inside an answer (nothing answers it) is closed with that dialog, and the test fails.</summary>
    Friend Sub WithDialogs(answer As Action(Of Form), job As Action)
        Dim answered As New Dictionary(Of Form, DateTime)
        Dim answering As Form = Nothing, stuck As String = Nothing
        Using tmr As New Timer With {.Interval = 300}, watch As New Timer With {.Interval = 500}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                         If f.Modal AndAlso f.Visible AndAlso (Not answered.ContainsKey(f) OrElse (DateTime.Now - answered(f)).TotalSeconds > 1) Then
                                             answered(f) = DateTime.Now
                                             answering = f : answer(f) : answering = Nothing
                                         End If
                                     Next
                                 End Sub
            AddHandler watch.Tick, Sub()
                                       Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) answering IsNot Nothing AndAlso f.Modal AndAlso f.Visible AndAlso Not answered.ContainsKey(f))
                                       If box IsNot Nothing Then stuck = box.Text : box.Close() : answering.Close()
                                   End Sub
            tmr.Start() : watch.Start()
            job()
        End Using
        If stuck IsNot Nothing Then Throw New Xunit.Sdk.XunitException("A box opened inside an answered dialog: " & stuck)
    End Sub
End Module
