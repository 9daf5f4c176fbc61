Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace DAL.Helpers

''' <summary>
''' Adds a parameter to a list in one call.
''' </summary>
Public Module ParameterListExtensions

    <Extension()>
    Public Sub CreateIntParameter(parameters As List(Of SqlParameter), fieldName As String, value As Integer?)
        parameters.Add(ParameterHelper.CreateParameter(fieldName, SqlDbType.Int, ParameterDirection.Input, value))
    End Sub

End Module

End Namespace
