' Connects the Save and Cancel buttons' Click events to the BusinessLogic handlers; it needs
' Fields and BusinessLogic to already exist.
Namespace ExcelExport_ProductPrice.Editor

    Public Class Controller

#Region " Ctor "

        Public Sub New(config As Configuration)

            With config

                'Main forms events

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With

        End Sub

#End Region

    End Class

End Namespace
