Imports System.Runtime.CompilerServices

Namespace PT.LorriLia
''' <summary>
''' GetDeleteCommand(Boolean) and GetInsertCommand(Boolean) of OleDbCommandBuilder, which the Jet
''' stand-in (stubs/Jet) shadows away (it keeps only GetUpdateCommand(Boolean)); they hand on to the
''' command builder's own DbCommandBuilder overloads, as its GetUpdateCommand(Boolean) does.
''' </summary>
Friend Module JetCommandBuilder
    <Extension()> Friend Function GetDeleteCommand(ByVal Builder As OleDb.OleDbCommandBuilder, ByVal useColumnsForParameterNames As Boolean) As OleDb.OleDbCommand
        Return DirectCast(DirectCast(Builder, System.Data.Common.DbCommandBuilder).GetDeleteCommand(useColumnsForParameterNames), OleDb.OleDbCommand)
    End Function
    <Extension()> Friend Function GetInsertCommand(ByVal Builder As OleDb.OleDbCommandBuilder, ByVal useColumnsForParameterNames As Boolean) As OleDb.OleDbCommand
        Return DirectCast(DirectCast(Builder, System.Data.Common.DbCommandBuilder).GetInsertCommand(useColumnsForParameterNames), OleDb.OleDbCommand)
    End Function
End Module
End Namespace
