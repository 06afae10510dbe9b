Imports System.Runtime.InteropServices

''' <summary>
''' Used to represent the title of a survey tape.
''' </summary>
''' <remarks></remarks>
<Guid("627DF03C-399E-4e14-AABE-C9DF467691B8"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> _
Public Interface ITitle

    ''' <summary>
    ''' The justification that is used when displaying the textPosition on the on-screen display.
    ''' </summary>
    ''' <remarks></remarks>
    Enum TextPosition
        ''' <summary>
        ''' Uses the same values as IFont.Justification. Vertical members are plain numbers in
        ''' the low two bits and horizontal ones are single bits above them, for example Bottom
        ''' Or Right = &amp;H12.
        ''' </summary>
        Top = &H0
        Center = &H1
        Bottom = &H2

        Left = &H4
        Middle = &H8
        Right = &H10
    End Enum

    ''' <summary>
    ''' Returns or Sets the title that will be displayed at the top of the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Text() As String

    ''' <summary>
    ''' Sets or returns if the string representing the Title of the tape is displayed right justified at the top of the screen.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Position() As TextPosition


End Interface
