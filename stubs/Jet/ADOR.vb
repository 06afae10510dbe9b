Imports System.Runtime.InteropServices

Namespace ADOR

    <Guid("00000543-0000-0010-8000-00AA006D2EA4")> _
    Public Enum AffectEnum
        adAffectCurrent = &H1
        adAffectGroup = &H2
        adAffectAll = &H3
        adAffectAllChapters = &H4
    End Enum

    ''' <summary>
    ''' This shares its GUID with ADODB.CursorTypeEnum, but the two are distinct .NET types and need
    ''' a conversion through Integer.
    ''' </summary>
    <Guid("0000051B-0000-0010-8000-00AA006D2EA4")> _
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    <Guid("0000051F-0000-0010-8000-00AA006D2EA4")> _
    Public Enum DataTypeEnum
        adEmpty = &H0
        adTinyInt = &H10
        adSmallInt = &H2
        adInteger = &H3
        adBigInt = &H14
        adUnsignedTinyInt = &H11
        adUnsignedSmallInt = &H12
        adUnsignedInt = &H13
        adUnsignedBigInt = &H15
        adSingle = &H4
        adDouble = &H5
        adCurrency = &H6
        adDecimal = &HE
        adNumeric = &H83
        adBoolean = &HB
        adError = &HA
        adUserDefined = &H84
        adVariant = &HC
        adIDispatch = &H9
        adIUnknown = &HD
        adGUID = &H48
        adDate = &H7
        adDBDate = &H85
        adDBTime = &H86
        adDBTimeStamp = &H87
        adBSTR = &H8
        adChar = &H81
        adVarChar = &HC8
        adLongVarChar = &HC9
        adWChar = &H82
        adVarWChar = &HCA
        adLongVarWChar = &HCB
        adBinary = &H80
        adVarBinary = &HCC
        adLongVarBinary = &HCD
        adChapter = &H88
        adFileTime = &H40
        adPropVariant = &H8A
        adVarNumeric = &H8B
        ''' <summary>
        ''' adArray is a flag combined with another type, e.g. adArray Or adInteger = &amp;H2003,
        ''' rather than a type of its own.
        ''' </summary>
        adArray = &H2000
    End Enum

End Namespace
