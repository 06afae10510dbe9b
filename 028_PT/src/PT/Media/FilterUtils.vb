' Builds, inspects and tears down DirectShow filter graphs. A filter can be created straight from
' a DLL file through its DllGetClassObject export and class factory, with the loaded module handle
' handed back so the caller frees it through FreeCOMFilter only after releasing the filter. Pin
' helpers enumerate a filter's pins into lists and match them by direction, connection state and
' major media type, and the backward search repeats that match filter by filter, following
' connected input pins upstream. Teardown helpers disconnect both ends of every connected pin and
' can also remove the filters from the graph.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Namespace PT.Media
    ''' <summary>
    ''' Helpers for building and tearing down filter graphs: filters loaded from a file without
    ''' registration, property pages, pin searches and disconnection.
    ''' </summary>
    Friend NotInheritable Class FilterUtils

        ''' <summary>Interfaces FindInterface searches the graph's filters for.</summary>
        Friend Enum Interfaces
            ''' <summary>
            ''' The only member; FindInterface tests each filter for IAMDirectSound when given it.
            ''' </summary>
            AMDirectSound
        End Enum

        ''' <summary>
        ''' The standard COM IClassFactory, declared because the class object from DllGetClassObject
        ''' is asked for this IID.
        ''' </summary>
        <ComImport(), Guid("00000001-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
        Private Interface IClassFactory
            Sub CreateInstance(<MarshalAs(UnmanagedType.IUnknown)> ByVal pUnkOuter As Object, ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppvObject As Object)
            Sub LockServer(ByVal fLock As Boolean)
        End Interface

        ''' <summary>
        ''' Matches the DllGetClassObject export; the returned HRESULT is negative on failure.
        ''' </summary>
        <UnmanagedFunctionPointer(CallingConvention.StdCall)>
        Private Delegate Function DllGetClassObjectDelegate(ByRef clsid As Guid, ByRef iid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppv As Object) As Integer

        Private Declare Unicode Function LoadLibrary Lib "kernel32" Alias "LoadLibraryW" (ByVal lpFileName As String) As IntPtr
        ''' <summary>
        ''' Ansi because GetProcAddress takes the export name only as a narrow string.
        ''' </summary>
        Private Declare Ansi Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
        Private Declare Function FreeLibrary Lib "kernel32" (ByVal hModule As IntPtr) As Boolean
        ''' <summary>
        ''' ppUnk, passed ByRef as one object, reaches the frame as the pointer to the single
        ''' IUnknown that cObjects = 1 describes.
        ''' </summary>
        Private Declare Unicode Function OleCreatePropertyFrame Lib "oleaut32" (ByVal hwndOwner As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal lpszCaption As String, ByVal cObjects As Integer, <MarshalAs(UnmanagedType.Interface)> ByRef ppUnk As Object, ByVal cPages As Integer, ByVal pPageClsID As IntPtr, ByVal lcid As Integer, ByVal dwReserved As Integer, ByVal pvReserved As IntPtr) As Integer

        ''' <summary>
        ''' Only shared members; no instances are made.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Creates a COM object from a DLL file without registration. Returns the module handle to
        ''' pass to FreeCOMFilter after the object is released, or IntPtr.Zero (and Nothing) when the
        ''' file is missing or cannot be loaded.
        ''' </summary>
        Friend Shared Function CreateCOMObjectFromPath(ByVal Path As String, ByVal ClassId As Guid, ByVal InterfaceType As Type, ByRef ComObject As Object) As IntPtr
            Dim hModule As IntPtr = IntPtr.Zero
            ComObject = Nothing
            Try
                ' A missing file is not an error here: the caller gets IntPtr.Zero and ComObject
                ' stays Nothing.
                If String.IsNullOrEmpty(Path) OrElse Not IO.File.Exists(Path) Then Return IntPtr.Zero
                hModule = LoadLibrary(Path)
                If hModule = IntPtr.Zero Then Return IntPtr.Zero
                Dim proc As IntPtr = GetProcAddress(hModule, "DllGetClassObject")
                ' From here each failure frees the module before returning zero, so only a
                ' successful call leaves a handle for the caller to own.
                If proc = IntPtr.Zero Then FreeLibrary(hModule) : Return IntPtr.Zero
                Dim getClassObject = CType(Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(proc, GetType(DllGetClassObjectDelegate)), DllGetClassObjectDelegate)
                Dim factoryObj As Object = Nothing
                Dim iidFactory As Guid = GetType(IClassFactory).GUID
                ' Asks the DLL for the class factory of ClassId; a negative HRESULT or no object
                ' means the file does not provide that class.
                If getClassObject(ClassId, iidFactory, factoryObj) < 0 OrElse factoryObj Is Nothing Then FreeLibrary(hModule) : Return IntPtr.Zero
                Dim iid As Guid = InterfaceType.GUID
                ' The instance is asked for InterfaceType's IID directly, and the factory is
                ' released right after because the instance no longer needs it.
                DirectCast(factoryObj, IClassFactory).CreateInstance(Nothing, iid, ComObject)
                Marshal.ReleaseComObject(factoryObj)
                If ComObject Is Nothing Then FreeLibrary(hModule) : Return IntPtr.Zero
                ' The module must stay loaded as long as ComObject is in use, so the handle is
                ' returned rather than freed.
                Return hModule
            Catch ex As Exception
                ' No loader for Windows modules (or no such class in the file).
                ComObject = Nothing
                Try
                    If hModule <> IntPtr.Zero Then FreeLibrary(hModule)
                Catch
                End Try
                Return IntPtr.Zero
            End Try
        End Function

        ''' <summary>
        ''' Same as CreateCOMObjectFromPath for IBaseFilter; Filter is Nothing when no object came
        ''' back, and a non-zero handle still has to reach FreeCOMFilter later.
        ''' </summary>
        Friend Shared Function CreateCOMFilterFromPath(ByVal Path As String, ByVal ClassId As Guid, ByRef Filter As IBaseFilter) As IntPtr
            Dim obj As Object = Nothing
            Dim h As IntPtr = CreateCOMObjectFromPath(Path, ClassId, GetType(IBaseFilter), obj)
            Filter = TryCast(obj, IBaseFilter)
            Return h
        End Function

        ''' <summary>
        ''' Ignores a zero handle and swallows failures, so passing the zero handle of a failed
        ''' creation does nothing.
        ''' </summary>
        Friend Shared Sub FreeCOMFilter(ByVal hModule As IntPtr)
            Try
                If hModule <> IntPtr.Zero Then FreeLibrary(hModule)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Shows the filter's property pages in a property frame. Without OLE's frame the filter's
        ''' settings are shown in a property grid.
        ''' </summary>
        Friend Shared Sub ShowPropertyPage(ByVal Filter As IBaseFilter)
            If Filter Is Nothing Then Exit Sub
            Dim pages = TryCast(Filter, ISpecifyPropertyPages)
            If pages Is Nothing Then Exit Sub
            Dim fi As New FilterInfo
            ' Only the filter's name is used, as the frame's caption; QueryFilterInfo adds a
            ' reference to the filter's graph, which is released at once.
            Filter.QueryFilterInfo(fi)
            If fi.pGraph IsNot Nothing Then Marshal.ReleaseComObject(fi.pGraph)
            Dim ca As New DsCAUUID
            ' GetPages allocates the array of page CLSIDs with CoTaskMem; Finally frees it however
            ' the frame ends.
            If pages.GetPages(ca) < 0 Then Exit Sub
            Try
                ' A local holds the filter because the frame takes the object by reference.
                Dim unk As Object = Filter
                OleCreatePropertyFrame(IntPtr.Zero, 0, 0, fi.achName, 1, unk, ca.cElems, ca.pElems, 0, 0, IntPtr.Zero)
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                ' Without oleaut32 or its entry point, a plain dialog with a property grid over
                ' the filter object is shown instead, closed by its OK button.
                Using frm As New Form With {.Text = fi.achName, .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(380, 420), .ShowInTaskbar = False}
                    Dim grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = Filter, .ToolbarVisible = False}
                    Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
                    frm.Controls.Add(grid) : frm.Controls.Add(ok) : frm.AcceptButton = ok
                    frm.ShowDialog()
                End Using
            Finally
                If ca.pElems <> IntPtr.Zero Then Marshal.FreeCoTaskMem(ca.pElems)
            End Try
        End Sub

        ''' <summary>True when any pin of the filter is connected.</summary>
        Friend Shared Function FilterConnected(ByVal Filter As IBaseFilter) As Boolean
            ' Index 0 gives the first connected pin in either direction; it is released because
            ' only its existence matters.
            Dim pin As IPin = DsFindPin.ByConnectionStatus(Filter, PinConnectedStatus.Connected, 0)
            If pin Is Nothing Then Return False
            Marshal.ReleaseComObject(pin)
            Return True
        End Function

        ''' <summary>Disconnects every connected pin of the filter (both ends).</summary>
        Friend Shared Sub DisconnectPins(ByVal Filter As IBaseFilter, ByVal Graph As IFilterGraph)
            If Filter Is Nothing Then Exit Sub
            Dim epins As IEnumPins = Nothing
            ' Pins are fetched one at a time; Next returns 0 as long as it delivered a pin.
            If Filter.EnumPins(epins) < 0 Then Exit Sub
            Dim arr(0) As IPin
            While epins.Next(1, arr, IntPtr.Zero) = 0
                Dim other As IPin = Nothing
                ' Each connected pin is cut at both ends, the peer first, through the graph when
                ' one is given and on the pins themselves otherwise.
                If arr(0).ConnectedTo(other) = 0 AndAlso other IsNot Nothing Then
                    If Graph IsNot Nothing Then
                        Graph.Disconnect(other)
                        Graph.Disconnect(arr(0))
                    Else
                        other.Disconnect()
                        arr(0).Disconnect()
                    End If
                    Marshal.ReleaseComObject(other)
                End If
                Marshal.ReleaseComObject(arr(0))
            End While
            Marshal.ReleaseComObject(epins)
        End Sub

        ''' <summary>Disconnects all filters of the graph; with Remove they are also taken out.</summary>
        Friend Shared Sub DisconnectFilters(ByVal Graph As IFilterGraph, ByVal Remove As Boolean)
            If Graph Is Nothing Then Exit Sub
            Dim ef As IEnumFilters = Nothing
            If Graph.EnumFilters(ef) < 0 Then Exit Sub
            ' All filters are gathered before any is changed, so the graph is not altered while
            ' its enumerator is still in use.
            Dim all As New List(Of IBaseFilter)
            Dim arr(0) As IBaseFilter
            While ef.Next(1, arr, IntPtr.Zero) = 0
                all.Add(arr(0))
            End While
            Marshal.ReleaseComObject(ef)
            For Each f As IBaseFilter In all
                DisconnectPins(f, Graph)
                ' Removal comes after disconnecting, and each gathered filter reference is
                ' released whether or not it was removed.
                If Remove Then Graph.RemoveFilter(f)
                Marshal.ReleaseComObject(f)
            Next
        End Sub

        Private Shared Function Direction(ByVal pin As IPin) As PinDirection
            Dim d As PinDirection
            ' The HRESULT is not checked; d keeps its default value when the query fails.
            pin.QueryDirection(d)
            Return d
        End Function

        Private Shared Function IsConnected(ByVal pin As IPin) As Boolean
            Dim other As IPin = Nothing
            ' A pin counts as connected only when ConnectedTo succeeds and yields a peer; the peer
            ' reference is released either way.
            Dim connected As Boolean = pin.ConnectedTo(other) = 0 AndAlso other IsNot Nothing
            If other IsNot Nothing Then Marshal.ReleaseComObject(other)
            Return connected
        End Function

        ''' <summary>
        ''' The caller receives the pins along with their references; a missing filter or a failed
        ''' enumeration gives an empty list.
        ''' </summary>
        Private Shared Function PinsOf(ByVal Filter As IBaseFilter) As List(Of IPin)
            Dim lst As New List(Of IPin)
            Dim ep As IEnumPins = Nothing
            If Filter Is Nothing OrElse Filter.EnumPins(ep) < 0 Then Return lst
            Dim arr(0) As IPin
            While ep.Next(1, arr, IntPtr.Zero) = 0
                lst.Add(arr(0))
            End While
            Marshal.ReleaseComObject(ep)
            Return lst
        End Function

        ''' <summary>The Index-th pin of that direction whose connection state is Connected.</summary>
        Friend Shared Function FindPinByConnectionAndDirection(ByVal Filter As IBaseFilter, ByVal Dir As PinDirection, ByVal Connected As Boolean, ByVal Index As Integer) As IPin
            ' Index counts only matching pins: with Index 1 the first pin of that direction and
            ' state is skipped and the second is returned.
            For Each p As IPin In PinsOf(Filter)
                If Direction(p) = Dir AndAlso IsConnected(p) = Connected Then
                    If Index = 0 Then Return p
                    Index -= 1
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The Index-th pin of that direction offering the major type (and, unless Connected, not yet connected).</summary>
        Friend Shared Function FindPinByMediaType(ByVal Filter As IBaseFilter, ByVal Dir As PinDirection, ByVal MajorType As Guid, ByVal Index As Integer, ByVal Connected As Boolean) As IPin
            For Each p As IPin In PinsOf(Filter)
                ' Pins of another direction or connection state are skipped before their media
                ' types are read.
                If Direction(p) <> Dir OrElse IsConnected(p) <> Connected Then Continue For
                Dim em As IEnumMediaTypes = Nothing
                Dim found As Boolean = False
                If p.EnumMediaTypes(em) >= 0 Then
                    Dim mts(0) As AMMediaType
                    ' Stops at the first media type with the wanted major type; each type read is
                    ' freed, matching or not.
                    While Not found AndAlso em.Next(1, mts, IntPtr.Zero) = 0
                        found = mts(0).majorType = MajorType
                        DsUtils.FreeAMMediaType(mts(0))
                    End While
                    Marshal.ReleaseComObject(em)
                End If
                If found Then
                    If Index = 0 Then Return p
                    Index -= 1
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Walks upstream from the pin's filter and returns the Index-th pin of that direction and
        ''' major type found on the way (unconnected unless Connected).
        ''' </summary>
        Friend Shared Function BackwardSearchFiltersForMediaType(ByVal Pin As IPin, ByVal Dir As PinDirection, ByVal MajorType As Guid, ByVal Index As Integer, ByVal Connected As Boolean) As IPin
            If Pin Is Nothing Then Return Nothing
            Dim pi As DirectShowLib.PinInfo
            Pin.QueryPinInfo(pi)
            ' The search starts at the filter that owns Pin itself.
            Dim current As IBaseFilter = pi.filter
            Dim seen As New List(Of IBaseFilter)
            ' seen stops the walk if a loop of connections leads back to a filter already
            ' searched.
            While current IsNot Nothing AndAlso Not seen.Contains(current)
                seen.Add(current)
                ' Index is applied anew in each filter, so it counts matching pins within one
                ' filter, not along the whole chain.
                Dim hit As IPin = FindPinByMediaType(current, Dir, MajorType, Index, Connected)
                If hit IsNot Nothing Then Return hit
                Dim upstream As IBaseFilter = Nothing
                For Each p As IPin In PinsOf(current)
                    Dim other As IPin = Nothing
                    ' The first connected input pin leads upstream; a filter with none, such as a
                    ' source, ends the walk with Nothing.
                    If Direction(p) = PinDirection.Input AndAlso p.ConnectedTo(other) = 0 AndAlso other IsNot Nothing Then
                        Dim opi As DirectShowLib.PinInfo
                        other.QueryPinInfo(opi)
                        upstream = opi.filter
                        Exit For
                    End If
                Next
                current = upstream
            End While
            Return Nothing
        End Function

        ''' <summary>The first filter of the graph that offers the interface.</summary>
        Friend Shared Function FindInterface(ByVal Graph As IFilterGraph, ByVal [Interface] As Interfaces) As IBaseFilter
            Dim ef As IEnumFilters = Nothing
            If Graph Is Nothing OrElse Graph.EnumFilters(ef) < 0 Then Return Nothing
            Dim arr(0) As IBaseFilter
            Try
                ' Filters that do not match are released as they pass; the one returned keeps its
                ' reference for the caller.
                While ef.Next(1, arr, IntPtr.Zero) = 0
                    Select Case [Interface]
                        Case Interfaces.AMDirectSound
                            If TypeOf arr(0) Is IAMDirectSound Then Return arr(0)
                    End Select
                    Marshal.ReleaseComObject(arr(0))
                End While
            Finally
                ' Finally releases the enumerator also on the early return of a match.
                Marshal.ReleaseComObject(ef)
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
