' Pairs an index with a marker value in a small value type with two public fields.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports TORLATIX.Core

Public Structure sVideoMarker
    Public iIndex, iMarker As Int32
    Public Sub New(index As Int32, marker As Int32)
        iIndex = index
        iMarker = marker
    End Sub
End Structure
