' Extends the framework CacheItem with the till reconciliation ID that keys Get's cache search and
' supplies its only procedure parameter.
Option Explicit On
Imports System.Collections.Concurrent, System.Collections.Generic, System.Data.SqlClient

Namespace DAL.Silos.TillReconciliation

  Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "
    Public Property TillReconciliationID As Integer?

#Region " SQLParameters "
    ''' <summary>
    ''' Rebuilt from the current ID on every read, as one Int input named TillReconciliationID.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(Helpers.ParameterHelper.CreateParameter("TillReconciliationID", SqlDbType.Int, ParameterDirection.Input, TillReconciliationID))
        Return parameters
      End Get
    End Property
#End Region
#Region " LinqParameters "
    ''' <summary>
    ''' A new list holding the same parameter objects as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
#End Region
#End Region

#Region " Constructors "
    Public Sub New()
      MyBase.new()
    End Sub
    Public Sub New(TillReconciliationID As Integer?)
      ' MyClass.New runs this class's parameterless constructor, and so the base one, before the
      ' ID is set.
      MyClass.New()
      Me.TillReconciliationID = TillReconciliationID
    End Sub
#End Region

  End Class

End Namespace
