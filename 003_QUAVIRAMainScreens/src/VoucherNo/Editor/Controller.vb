' Connects the screen's controls to BusinessLogic: Save and Cancel clicks go to the button
' handlers, and search box edits and validation go to the search handlers. Fields and
' BusinessLogic must already exist on the configuration when it is constructed.
Imports System.ComponentModel

Namespace VoucherNo.Editor
    Public Class Controller

#Region " Init "

        Sub New(ByVal config As Configuration)
            With config

#End Region

#Region " Script "

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.SearchTextBox.TextChanged, AddressOf .BusinessLogic.SearchTextBox_TextChanged
                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
#End Region

            End With
        End Sub

    End Class


End Namespace
