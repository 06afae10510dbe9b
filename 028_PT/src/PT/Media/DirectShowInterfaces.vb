' Declares the managed views of native COM interfaces for an H.264 encoder, a muxer and a graph
' bridge controller, along with the enums that carry their settings. Encoder and muxer settings
' come in get_/put_ pairs that share one enum or primitive type. Enum members reach native code as
' their integer values, so those numbers must stay exactly as written. The encoder and muxer
' interfaces derive from IUnknown, while the bridge controller is declared dispatch-based.
Imports System.Runtime.InteropServices
Imports System.Security

Namespace PT.Media
    ''' <summary>
    ''' Dictates the audio profile used by MainConcept
    ''' </summary>
    Enum audio_object_type
        ''' <summary>
        ''' Numbering starts at 1, so LOW is 2, SSR is 3 and LTP is 4, and 0 is not a named member.
        ''' </summary>
        MAIN = 1
        LOW
        SSR
        LTP
    End Enum

    ''' <summary>
    ''' Dictates the audio output used by MainConcept
    ''' </summary>
    Enum audio_output_type
        RAW = 0
        ADTS
        LATM
    End Enum

    ''' <summary>
    ''' Dictates the audio version used by MainConcept
    ''' </summary>
    Enum audio_version
        MPEG4 = 0
        MPEG2
    End Enum

    ''' <summary>
    ''' Dictates the level profile used by MainConcept
    ''' </summary>
    Enum level_idc
        LEVEL_AUTO = 0
        ''' <summary>
        ''' Each value is the level times ten, so level 3.1 is 31 and level 5.1 is 51; LEVEL_AUTO at
        ''' 0 falls outside that scheme.
        ''' </summary>
        LEVEL_1 = 10
        LEVEL_1_1 = 11
        LEVEL_1_2 = 12
        LEVEL_1_3 = 13
        LEVEL_2 = 20
        LEVEL_2_1 = 21
        LEVEL_2_2 = 22
        LEVEL_3 = 30
        LEVEL_3_1 = 31
        LEVEL_3_2 = 32
        LEVEL_4 = 40
        LEVEL_4_1 = 41
        LEVEL_4_2 = 42
        LEVEL_5 = 50
        LEVEL_5_1 = 51
    End Enum

    Enum mb_encoding
        CAVLC = 0
        CABAC
    End Enum

    Enum picture_type
        PICTURE_AUTO = 0
        PICTURE_FRAME
        PICTURE_TFF
        PICTURE_BFF
    End Enum

    Enum profile_idc
        PROFILE_AUTO = 0
        ''' <summary>
        ''' The numbers have gaps (66, 77, 100, 110, 122), so profiles cannot be stepped through by
        ''' adding one.
        ''' </summary>
        PROFILE_BASELINE = 66
        PROFILE_MAIN = 77
        PROFILE_HIGH = 100
        PROFILE_HIGH10 = 110
        PROFILE_HIGH422 = 122
    End Enum

    Enum rate_control
        CBR = 0
        VBR
    End Enum

    Enum target_usage
        USAGE_AUTO = 0
        ''' <summary>
        ''' Only 1, 4 and 7 are named, but any other integer still casts to this type without error
        ''' and simply has no name.
        ''' </summary>
        USAGE_BEST_QUALITY = 1
        USAGE_BALANCED = 4
        USAGE_BEST_SPEED = 7
    End Enum

    Enum time_type
        TIME_DEFAULT = 0
        TIME_SEQUENTAL = 1
        TIME_ENCODED = 2
        ''' <summary>
        ''' TIME_AS_INPUT shares the value 0 with TIME_DEFAULT, so the two compare equal and
        ''' ToString on 0 may return either name.
        ''' </summary>
        TIME_AS_INPUT = 0
    End Enum

    ''' <summary>
    ''' Each declaration takes the next vtable slot after the IUnknown methods, so inserting,
    ''' removing or reordering members makes a call reach the wrong native method.
    ''' </summary>
    <System.Runtime.InteropServices.ComImport> _
        <System.Runtime.InteropServices.Guid("09FA2EA3-4773-41a8-90DC-9499D4061E9F"), _
        System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown), System.Security.SuppressUnmanagedCodeSecurity()> _
    Interface IH264Encoder
        ''' <summary>
        ''' With PreserveSig on a Sub, the native return code is dropped, so a failed get or put
        ''' raises no exception on the managed side.
        ''' </summary>
        <PreserveSig()> Sub get_Bitrate(<Out()> ByRef plValue As Integer) '5 Mbps by default for all types
        <PreserveSig()> Sub put_Bitrate(<[In]()> ByVal lValue As Integer) '5 Mbps by default for all types
        <PreserveSig()> Sub get_RateControl(<Out()> ByRef pValue As rate_control)
        <PreserveSig()> Sub put_RateControl(<[In]()> ByVal pValue As rate_control)
        <PreserveSig()> Sub get_MbEncoding(<Out()> ByRef pValue As mb_encoding)
        <PreserveSig()> Sub put_MbEncoding(<[In]()> ByVal pValue As mb_encoding)
        <PreserveSig()> Sub get_GOP(<Out()> ByRef pValue As Boolean)
        <PreserveSig()> Sub put_GOP(<[In]()> ByVal pValue As Boolean)
        <PreserveSig()> Sub get_AutoBitrate(<Out()> ByRef pValue As Boolean)
        <PreserveSig()> Sub put_AutoBitrate(<[In]()> ByVal pValue As Boolean)
        <PreserveSig()> Sub get_Profile(<Out()> ByRef pValue As profile_idc)
        <PreserveSig()> Sub put_Profile(<[In]()> ByVal pValue As profile_idc)
        <PreserveSig()> Sub get_Level(<Out()> ByRef pValue As level_idc)
        <PreserveSig()> Sub put_Level(<[In]()> ByVal pValue As level_idc)
        <PreserveSig()> Sub get_Usage(<Out()> ByRef pValue As target_usage)
        <PreserveSig()> Sub put_Usage(<[In]()> ByVal pValue As target_usage)
        <PreserveSig()> Sub get_SequentalTiming(<Out()> ByRef pValue As time_type)
        <PreserveSig()> Sub put_SequentalTiming(<[In]()> ByVal pValue As time_type)
        ''' <summary>
        ''' A single call returns both interval values through the two Out parameters, and
        ''' put_SliceIntervals takes them in the same order.
        ''' </summary>
        <PreserveSig()> Sub get_SliceIntervals(<Out()> ByRef piIDR As Integer, <Out()> ByRef piP As Integer)
        <PreserveSig()> Sub put_SliceIntervals(<[In]()> ByVal piIDR As Integer, <[In]()> ByVal piP As Integer)

    End Interface

    <System.Runtime.InteropServices.ComImport, System.Security.SuppressUnmanagedCodeSecurity(), System.Runtime.InteropServices.Guid("99DC9BE5-0AFA-45d4-8370-AB021FB07CF4"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> _
    Interface IMuxerConfig

        <PreserveSig()> Sub get_SingleThread(<Out()> ByRef pValue As Boolean)
        <PreserveSig()> Sub put_SingleThread(<[In]()> ByVal pValue As Boolean)
        ''' <summary>
        ''' This property has no PreserveSig, so its get and set accessors take the two slots after
        ''' put_SingleThread, and a failing native call surfaces as an exception.
        ''' </summary>
        Property CorrectTiming As Boolean

    End Interface


    ''' <summary>
    ''' The interface is declared IDispatch-based, so calls go through IDispatch rather than by
    ''' vtable position.
    ''' </summary>
    <ComImport(), System.Security.SuppressUnmanagedCodeSecurity(), _
    InterfaceType(ComInterfaceType.InterfaceIsIDispatch), _
    Guid("8C4D8054-FCBA-4783-865A-7E8B3C814011")> _
    Interface IGMFBridgeController

        ''' <summary>
        ''' The members take the default values 0, 1 and 2 and are passed to native code as those
        ''' integers.
        ''' </summary>
        Enum eFormatType
            eUncompressed
            eMuxInputs
            eAny
        End Enum

        ''' <summary>
        ''' Both flags are 16-bit integers rather than Boolean, so callers pass the numeric true and
        ''' false values the native side expects.
        ''' </summary>
        <PreserveSig()>
        Sub AddStream( _
            <[In]()> ByVal bVideo As Int16, _
            <[In]()> ByVal AllowedTypes As eFormatType, _
            <[In]()> ByVal bDiscardUnconnected As Int16)

        <PreserveSig()>
        Function InsertSinkFilter( _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pGraph As Object) As <MarshalAs(UnmanagedType.IUnknown)> Object

        <PreserveSig()>
        Function InsertSourceFilter( _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pUnkSourceGraphSinkFilter As Object, _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pRenderGraph As Object) As <MarshalAs(UnmanagedType.IUnknown)> Object

        <PreserveSig()>
        Function CreateSourceGraph( _
            <[In](), MarshalAs(UnmanagedType.BStr)> ByVal strFile As String, _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pGraph As Object) As <MarshalAs(UnmanagedType.IUnknown)> Object

        <PreserveSig()>
        Function CreateRenderGraph( _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pSourceGraphSinkFilter As Object, _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pRenderGraph As Object) As <MarshalAs(UnmanagedType.IUnknown)> Object

        <PreserveSig()>
        Sub BridgeGraphs( _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pSourceGraphSinkFilter As Object, _
            <[In](), MarshalAs(UnmanagedType.IUnknown)> ByVal pRenderGraphSourceFilter As Object)

        ''' <summary>
        ''' The hwnd parameter is an IntPtr, so the handle stays pointer-sized in both 32-bit and
        ''' 64-bit processes.
        ''' </summary>
        <PreserveSig()>
        Sub SetNotify(<[In]()> ByVal hwnd As IntPtr, <[In]()> ByVal msg As Int32)

        <PreserveSig()>
        Sub SetBufferMinimum( _
        <[In]()> ByVal nMillisecs As Int32)

        <PreserveSig()>
        Function GetSegmentTime() As Double

        <PreserveSig()>
        Sub NoMoreSegments()

        <PreserveSig()>
        Function GetSegmentOffset() As Double

    End Interface


End Namespace
