' Carries the nullable key of one bonded pick list and turns it into SQL parameters. Each read of
' SQLParameters builds a new list holding one input parameter made from BondedPickListID.
' LinqParameters copies that list, so both return the same parameter set.
Imports System.Data.SqlClient
Namespace DAL.Silos.BondedPickList
Public Class CacheItem
	Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    '' ''<WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc(KeyFields, "rowstyle=""4"">">
    Public Property BondedPickListID As Integer?
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' The value goes in as a nullable Integer. How Nothing is written into the parameter
            ' is left to ParameterHelper.CreateParameter.
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
            Return parameters
        End Get
    End Property
    '' ''<WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc(KeyFields)>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' Because this starts from SQLParameters, any key parameter added there also shows up
            ' here.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
    '' ''</WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc>

    Public Sub New()

    End Sub

    '' ''<WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc(KeyFieldConstructors, "multiline=""yes""")>
    Public Sub New(ByVal BondedPickListID As Integer?)
        Me.BondedPickListID = BondedPickListID
    End Sub
    '' ''</WW_CodeGen:DD_ObjectTemplate_CopyFromWordDoc>
End Class
End Namespace
