Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace BondedPickListItem.Editor
    ''' <summary>
    ''' Connects the editor's controls to handlers on the configuration's BusinessLogic, and keeps
    ''' no state of its own after construction.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Handlers are wired once per Configuration, because Configuration creates only one
        ''' Controller. Creating another one would make each event fire twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Both Fields and BusinessLogic are read here, so the configuration must have set them
            ' before constructing the controller; if either is Nothing, the constructor throws.
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Each text box gets its own TextChanged handler, which fires whenever the text
                ' changes, whether the user types it or code sets it.
                AddHandler .Fields.BottlingCostExcVATTextBox.TextChanged, AddressOf .BusinessLogic.BottlingCostExcVATTextBox_TextChanged
                AddHandler .Fields.MiscCostExcVATTextBox.TextChanged, AddressOf .BusinessLogic.MiscCostExcVATTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.ToItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ToItemQtyTextBox_TextChanged
                AddHandler .Fields.ToRotationNoTextBox.TextChanged, AddressOf .BusinessLogic.ToRotationNoTextBox_TextChanged
                ' The product selector is wired twice: once for its text changing and once for its
                ' separate button being clicked.
                AddHandler .Fields.ToProductIDSelector.TextChanged, AddressOf .BusinessLogic.ToProductIDSelector_TextChanged
                AddHandler .Fields.ToProductIDSelector_Button.Click, AddressOf .BusinessLogic.ToProductIDSelectorButton_Click

            End With
        End Sub

    End Class
End Namespace
