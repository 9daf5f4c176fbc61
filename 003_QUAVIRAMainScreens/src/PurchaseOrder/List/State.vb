' State is an immutable value describing the list screen; its only member records whether the grid
' has no data, fixed by its constructor.
Imports System.Windows.Forms

Imports QUAVIRA.Main.Constants.CloudStreet

#Region "Imports"

#End Region

Namespace PurchaseOrder.List

#Region "State"

  ''' <summary>
  ''' Represent the screen state (read-only properties)
  ''' </summary>
  Public Structure State

#Region "Declarations"

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal noGridData As Boolean)
      HasNoGridData = noGridData
    End Sub

#End Region

  End Structure

#End Region

End Namespace
