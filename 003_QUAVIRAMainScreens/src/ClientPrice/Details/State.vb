' An immutable pair of flags, HasInvalidGrid and HasNoClientPriceGridData, set once through the
' constructor and read-only afterwards.
Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Main

Imports QUAVIRA.Common.Constants

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs

Namespace ClientPrice.Details

Public Structure State
  ReadOnly Property HasInvalidGrid() As Boolean
  ReadOnly Property HasNoClientPriceGridData() As Boolean


  ''' <summary>
  ''' The parameters share the property names, so Me. is needed to assign the read-only properties
  ''' rather than the parameters.
  ''' </summary>
  Public Sub New(
   ByVal HasInvalidGrid As Boolean,
   ByVal HasNoClientPriceGridData As Boolean)

    Me.HasInvalidGrid = HasInvalidGrid
    Me.HasNoClientPriceGridData = HasNoClientPriceGridData

  End Sub

End Structure
End Namespace
