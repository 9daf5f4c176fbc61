' Connects the Save and Close buttons to BusinessLogic click handlers when
' Configuration.Initialise constructs it.
Namespace ExcelExport_SupplierPrice.Editor

Public Class Controller

#Region " Constructor "

  Public Sub New(config As Configuration)
    With config

      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

    End With
  End Sub

#End Region


End Class

End Namespace
