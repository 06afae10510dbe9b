' Helpers that turn object lists into DataTables and classify a DataColumn's or Type's data as
' string, date/time or numeric, plus returning a numeric type's boxed limits. The column checks
' delegate to the Type-based helpers, and IsStringType and IsValueType first try non-public
' getters on the column through reflection. The Type-based helpers catch all exceptions and return
' False or Nothing.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace PT.LorriLia
Friend Module ControlExtensions
 ''' <summary>
 ''' Builds one column per property that TypeDescriptor reports for T, not for each item's runtime
 ''' type, then one row per item in enumeration order; an empty source gives a table with columns
 ''' but no rows.
 ''' </summary>
 Public Function PropertiesToDataTable(Of T)(source As IEnumerable(Of T)) As DataTable
  Dim table As New DataTable()
  Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
  For Each prop As PropertyDescriptor In properties
   ' DataColumn cannot hold Nullable types, so a property typed Integer? produces an Integer
   ' column, while a plain String property keeps String.
   Dim myColumn As DataColumn = table.Columns.Add(prop.Name, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
   myColumn.Caption = prop.DisplayName
   myColumn.ReadOnly = prop.IsReadOnly
  Next
  For Each item As T In source
   Dim row As DataRow = table.NewRow()
   For Each prop As PropertyDescriptor In properties
    ' A property returning Nothing is stored as DBNull.Value, which a DataRow needs for empty
    ' cells, so nullable columns round-trip as nulls.
    row(prop.Name) = If(prop.GetValue(item), DBNull.Value)
   Next
   table.Rows.Add(row)
  Next
  Return table
 End Function

 ''' <summary>
 ''' Counts entries equal to Value by a linear scan; returns 0 for an empty list, and a Nothing list
 ''' throws.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function NumberofTimes(lst As List(Of String), Value As String) As Integer
  Dim dTimes As Integer = 0
  For Each line As String In lst
   If line = Value Then
    dTimes += 1
   End If
  Next
  Return dTimes
 End Function
 
 ''' <summary>
 ''' Matches on the type's simple name only, so any type named String in any namespace passes this
 ''' first check.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 <Extension()> Friend Function IsStringType(Column As DataColumn) As Boolean
  If Column.DataType.Name.ToLower() = "string" Then
   Return True
  End If

  ' Looks up a non-public instance getter on the column; if it is absent, or invoking it throws,
  ' the answer comes from StringDataType, which accepts String and Char.
  Dim prop As System.Reflection.MethodInfo = Column.GetType().GetMethod("get_IsStringType", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
  If prop IsNot Nothing Then
   Try
    Return CBool(prop.Invoke(Column, Nothing))
   Catch ex As Exception
    Return StringDataType(Column.DataType)
   End Try
  Else
   Return StringDataType(Column.DataType)
  End If

 End Function

 ''' <summary>
 ''' Unlike IsStringType there is no Try here, so an exception from invoking the getter propagates
 ''' to the caller.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function IsValueType(Column As DataColumn) As Boolean
  Dim prop As System.Reflection.MethodInfo = Column.GetType().GetMethod("get_IsValueType", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
  If prop IsNot Nothing Then
   Return CBool(prop.Invoke(Column, Nothing))
  End If
  ' When the getter is not found the column is treated as a value type, whatever its DataType is.
  Return True
 End Function

 ''' <summary>
 ''' Only DateTime and DateTimeOffset count; a Date column matches because Date is DateTime.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 <Extension()> Friend Function IsDateTimeType(Column As DataColumn) As Boolean
  Return DateTimeDataType(Column.DataType)
 End Function

 <System.Diagnostics.DebuggerStepThrough()>
 <Extension()> Friend Function IsNumericType(Column As DataColumn) As Boolean
  Return NumericDataType(Column.DataType)
 End Function
 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function StringDataType(value As [Type]) As Boolean
  ' A Nothing value throws inside Equals and lands in the Catch, so it yields False rather than an
  ' exception.
  Try
   Select Case True
    Case value.Equals(GetType(String))
     Return True
    Case value.Equals(GetType([Char]))
     Return True
    Case Else
     Return False
   End Select
  Catch ex As Exception
   Return False
  End Try
 End Function

 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function DateTimeDataType(value As [Type]) As Boolean
  Try
   Select Case True
    Case value.Equals(GetType(DateTime))
     Return True
    Case value.Equals(GetType(DateTimeOffset))
     Return True
    Case Else
     Return False
   End Select
  Catch ex As Exception
   Return False
  End Try
 End Function

 ''' <summary>
 ''' Covers the eight integral types plus Single, Double and Decimal; Char, Boolean and Nullable
 ''' types return False.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function NumericDataType(value As [Type]) As Boolean
  Try
   Select Case True
    Case value.Equals(GetType(Byte))
     Return True
    Case value.Equals(GetType(SByte))
     Return True
    Case value.Equals(GetType(Short))
     Return True
    Case value.Equals(GetType(UShort))
     Return True
    Case value.Equals(GetType(Integer))
     Return True
    Case value.Equals(GetType(UInteger))
     Return True
    Case value.Equals(GetType(Long))
     Return True
    Case value.Equals(GetType(ULong))
     Return True
    Case value.Equals(GetType([Single]))
     Return True
    Case value.Equals(GetType(Double))
     Return True
    Case value.Equals(GetType([Decimal]))
     Return True
    Case Else
     Return False
   End Select
  Catch ex As Exception
   Return False
  End Try
 End Function


 ''' <summary>
 ''' The limit comes back boxed in the matching type, e.g. GetType(Short) gives a boxed 32767;
 ''' non-numeric or Nothing input gives Nothing.
 ''' </summary>
 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function MaxValue(value As [Type]) As Object
  Try
   Select Case True
    Case value.Equals(GetType(Byte))
     Return Byte.MaxValue
    Case value.Equals(GetType(SByte))
     Return SByte.MaxValue
    Case value.Equals(GetType(Short))
     Return Short.MaxValue
    Case value.Equals(GetType(UShort))
     Return UShort.MaxValue
    Case value.Equals(GetType(Integer))
     Return Integer.MaxValue
    Case value.Equals(GetType(UInteger))
     Return UInteger.MaxValue
    Case value.Equals(GetType(Long))
     Return Long.MaxValue
    Case value.Equals(GetType(ULong))
     Return ULong.MaxValue
    Case value.Equals(GetType(Single))
     Return Single.MaxValue
    Case value.Equals(GetType(Double))
     Return Double.MaxValue
    Case value.Equals(GetType(Decimal))
     Return Decimal.MaxValue
    Case Else
     Return Nothing
   End Select
  Catch ex As Exception
   Return Nothing
  End Try
 End Function

 <System.Diagnostics.DebuggerStepThrough()> _
 Friend Function MinValue(value As [Type]) As Object
  Try
   Select Case True
    Case value.Equals(GetType(Byte))
     Return Byte.MinValue
    Case value.Equals(GetType(SByte))
     Return SByte.MinValue
    Case value.Equals(GetType(Short))
     Return Short.MinValue
    Case value.Equals(GetType(UShort))
     Return UShort.MinValue
    Case value.Equals(GetType(Integer))
     Return Integer.MinValue
    Case value.Equals(GetType(UInteger))
     Return UInteger.MinValue
    Case value.Equals(GetType(Long))
     Return Long.MinValue
    Case value.Equals(GetType(ULong))
     Return ULong.MinValue
    ' Single.MinValue and Double.MinValue are the most negative finite values, not the smallest
    ' positive ones.
    Case value.Equals(GetType([Single]))
     Return Single.MinValue
    Case value.Equals(GetType(Double))
     Return Double.MinValue
    Case value.Equals(GetType(Decimal))
     Return Decimal.MinValue
    Case Else
     Return Nothing
   End Select
  Catch ex As Exception
   Return Nothing
  End Try
 End Function
End Module
End Namespace
