' Builds and holds every control for the delivery order line editor: header labels,
' Close/Save/Delete buttons, and a labelled input for each editable field, plus nullable
' properties for record identity and status. All control creation happens in the constructor. Once
' New returns, every control property except HeaderPanelUserInfoLabel refers to a live instance.
' Each button except Close, each input and each label is tagged with the "Purchases" security
' group. Most inputs also get a design permission type, so permission handling built on
' ControlPermissions reads its settings from here.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Interfaces

Namespace DeliveryOrderLine.Editor

''' <summary>
''' Only the three header label properties are exposed through IFields; the buttons, inputs and
''' bound values are reached through the concrete Fields type.
''' </summary>
Public Class Fields
	Implements IFields

	''' <summary>
	''' Assigned once in the constructor and read-only afterwards, so the configuration cannot be
	''' swapped for the life of this instance.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Each control is created before its ControlPermissions are touched, because the property is
	''' Nothing until the With block assigns it and setting the security group first would throw a
	''' NullReferenceException. Labels follow their inputs, but nothing here depends on that order.
	''' </summary>
	Public Sub New(configuration As Configuration)

		' Store our config
		_cfg = configuration

		'Header Labels: Main title + subtitle
		HeaderPanelTitleLabel = New Label With {
			.Font = StyleHelper.GetFont(14),
			.ForeColor = Color.White,
			.Caption = "Delivery Order Line"
		}

		' No caption is set, so the subtitle starts empty and must be given text after
		' construction to show anything.
		HeaderPanelSubTitleLabel = New Label With {
			.Font = StyleHelper.GetFont(12),
			.ForeColor = Color.Yellow
		}

		'Buttons:
		MainCancelButton = New Button With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False
		}

		' Save and Delete are marked IsDataAction and put in the "Purchases" group, while Close
		' gets neither, so Close is left outside the group's permission settings.
		MainSaveButton = New Button With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"
        MainDeleteButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
        }
        MainDeleteButton.ControlPermissions.SecurityGroup = "Purchases"

        ' Weight accepts zero up to one hundred billion, with no negatives. The "n2" format shows
        ' two decimals with group separators, so 1234.5 displays as 1,234.50.
        ApproxWeightTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ApproxWeightTextBox",
			.MinValue = 0,
			.MaxValue = 100000000000,
			.MaxLength = 28,
			.FormatString = "n2",
			.Height = 23
		}
		' SecurityGroupChecked is used for most inputs; CurrencyCodeTextBox and
		' RelatedPurchaseOrderIDSelector use SecurityGroupIDChecked instead, so changing one kind
		' does not change the other.
		ApproxWeightTextBox.ControlPermissions.SecurityGroup = "Purchases"
		ApproxWeightTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        ' Labels receive only a SecurityGroup and no DesignPermissionType, unlike the inputs they
        ' caption.
        ApproxWeightTextBox_Label = New Label With {
            .Caption = "Approx Weight (KG):"
        }
        ApproxWeightTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' The range is given as strings and the display format puts the day first, so the first
        ' two digits shown are the day and the middle two the month. Both date pickers share the
        ' same bounds and format.
        CollectionDateDatePicker = New DatePicker With {
            .Name = "CollectionDateDatePicker",
            .MinValue = "01/01/1900",
            .MaxValue = "01/01/2050",
            .FormatString = "dd/MM/yyyy",
            .Height = 23
        }
		CollectionDateDatePicker.ControlPermissions.SecurityGroup = "Purchases"
		CollectionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        CollectionDateDatePicker_Label = New Label With {
            .Caption = "Collection Date:"
        }
        CollectionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Multiline with a 200-character cap, but the height is a single 23-pixel row, so longer
        ' text wraps inside a short box unless the layout resizes it.
        CollectionLocationTextBox = New NonMaskedTextBox With {
            .Name = "CollectionLocationTextBox",
            .MaxLength = 200,
            .IsMultiLine = True,
            .Height = 23
        }
        CollectionLocationTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CollectionLocationTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        CollectionLocationTextBox_Label = New Label With {
            .Caption = "Collection Location:"
        }
        CollectionLocationTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryLocationTextBox = New NonMaskedTextBox With {
            .Name = "DeliveryLocationTextBox",
            .MaxLength = 200,
            .IsMultiLine = True,
            .Height = 23
        }
        DeliveryLocationTextBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryLocationTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        DeliveryLocationTextBox_Label = New Label With {
            .Caption = "Delivery Location:"
        }
        DeliveryLocationTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Created with no items or data source, so the service level choices must be supplied
        ' after construction before anything can be picked.
        DeliveryServiceLevelIDComboBox = New ComboBox With {
            .Name = "DeliveryServiceLevelIDComboBox",
            .Height = 23
        }
        DeliveryServiceLevelIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
        DeliveryServiceLevelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        DeliveryServiceLevelIDComboBox_Label = New Label With {
            .Caption = "Service Level:"
        }
        DeliveryServiceLevelIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' This is the only input with IsRequired set, and its label caption ends with "*" to
        ' match. It is also the only numeric field that accepts negatives, spanning minus one
        ' trillion to one trillion with two displayed decimals.
        LinePriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "LinePriceTextBox",
            .IsRequired = True,
            .MinValue = -1000000000000,
            .MaxValue = 1000000000000,
            .MaxLength = 13,
            .FormatString = "n2",
            .Height = 23
        }
        LinePriceTextBox.ControlPermissions.SecurityGroup = "Purchases"
        LinePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        LinePriceTextBox_Label = New Label With {
            .Caption = "Delivery Cost: *"
        }
        LinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Integer input with "n0", so no decimals are shown and 1500 displays as 1,500. The two
        ' billion maximum stays below the Integer limit of 2,147,483,647, and ten characters fit
        ' its ten digits.
        NoOfCasesTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "NoOfCasesTextBox",
            .MinValue = 0,
            .MaxValue = 2000000000,
            .MaxLength = 10,
            .FormatString = "n0",
            .Height = 23
        }
        NoOfCasesTextBox.ControlPermissions.SecurityGroup = "Purchases"
        NoOfCasesTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        NoOfCasesTextBox_Label = New Label With {
            .Caption = "No of Cases:"
        }
        NoOfCasesTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Same bounds, length and format as the cases box.
        NoOfPalletsTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "NoOfPalletsTextBox",
            .MinValue = 0,
            .MaxValue = 2000000000,
            .MaxLength = 10,
            .FormatString = "n0",
            .Height = 23
        }
        NoOfPalletsTextBox.ControlPermissions.SecurityGroup = "Purchases"
        NoOfPalletsTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked
        NoOfPalletsTextBox_Label = New Label With {
            .Caption = "No of Pallets:"
        }
        NoOfPalletsTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Notes allow 250 characters, more than either location box.
        NoteTextBox = New NonMaskedTextBox With {
            .Name = "NoteTextBox",
            .MaxLength = 250,
            .IsMultiLine = True,
            .Height = 23
        }
        NoteTextBox.ControlPermissions.SecurityGroup = "Purchases"
        NoteTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        NoteTextBox_Label = New Label With {
            .Caption = "Notes:"
        }
        NoteTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Non-negative decimal up to one trillion, two decimals shown; unlike the price box it
        ' rejects values below zero.
        RedsExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "RedsExcVATTextBox",
            .MinValue = 0,
            .MaxValue = 1000000000000,
            .MaxLength = 13,
            .FormatString = "n2",
            .Height = 23
        }
        RedsExcVATTextBox.ControlPermissions.SecurityGroup = "Purchases"
        RedsExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        RedsExcVATTextBox_Label = New Label With {
            .Caption = "Reds:"
        }
        RedsExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Single-line text capped at 50 characters.
        ReleaseCodeTextBox = New NonMaskedTextBox With {
            .Name = "ReleaseCodeTextBox",
            .MaxLength = 50,
            .Height = 23
        }
        ReleaseCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        ReleaseCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        ReleaseCodeTextBox_Label = New Label With {
            .Caption = "Release Code:"
        }
        ReleaseCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' No MaxLength is set, so this box relies on the control's own default length.
        CurrencyCodeTextBox = New NonMaskedTextBox With {
            .Name = "CurrencyCodeTextBox",
            .Height = 23
        }
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupIDChecked

        CurrencyCodeTextBox_Label = New Label With {
            .Caption = "Currency Code:"
        }
        CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' The ">>" button has no Name or Height, unlike the other buttons. It is marked
        ' IsDataAction and sits beside RelatedPurchaseOrderIDSelector.
        RelatedPurchaseOrderIDSelector_Button = New Button With {
            .Caption = ">>",
            .IsDataAction = True
        }
        RelatedPurchaseOrderIDSelector_Button.ControlPermissions.SecurityGroup = "Purchases"

        ' The related purchase text box has no Height or MaxLength set. The nullable
        ' RelatedPurchaseOrderID property is separate and is not kept in step with this box
        ' anywhere in this class.
        RelatedPurchaseOrderIDSelector = New NonMaskedTextBox With {
            .Name = "RelatedPurchaseOrderIDSelector"
        }
        RelatedPurchaseOrderIDSelector.ControlPermissions.SecurityGroup = "Purchases"
        RelatedPurchaseOrderIDSelector.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupIDChecked

        RelatedPurchaseOrderIDSelector_Label = New Label With {
            .Caption = "Related Purchase No:"
        }
        RelatedPurchaseOrderIDSelector_Label.ControlPermissions.SecurityGroup = "Purchases"
        ' Uses the same range and day-first format as the collection date picker, so the two dates
        ' are entered and shown the same way.
        ScheduledDeliveryDateDatePicker = New DatePicker With {
            .Name = "ScheduledDeliveryDateDatePicker",
            .MinValue = "01/01/1900",
            .MaxValue = "01/01/2050",
            .FormatString = "dd/MM/yyyy",
            .Height = 23
        }
        ScheduledDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Purchases"
        ScheduledDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.SecurityGroupChecked

        ScheduledDeliveryDateDatePicker_Label = New Label With {
            .Caption = "Delivery Date:"
        }
        ScheduledDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Purchases"
    End Sub 'New

	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	''' <summary>
	''' Never assigned in the constructor, so this stays Nothing until a caller sets it; code using
	''' it through IFields must allow for that.
	''' </summary>
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
	''' <summary>
	''' Preset to 1039 and can be overwritten, since it is a plain settable property.
	''' </summary>
	Public Property AppScreenID As Integer? = 1039

	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

#Region "Bound Fields"

    ''' <summary>
    ''' Both IDs start as Nothing rather than 0, so "no record" can be told apart from a real key of
    ''' zero.
    ''' </summary>
    Public Property DeliveryOrderLineID As Integer? = Nothing
    Public Property PurchaseOrderID As Integer? = Nothing
    Public Property SubtitleText As String = Nothing

    ''' <summary>
    ''' Tri-state flags: Nothing means the status is unknown, which is different from an explicit
    ''' False.
    ''' </summary>
    Public Property IsCancelled As Boolean? = Nothing
    Public Property IsConfirmed As Boolean? = Nothing
    Public Property IsPending As Boolean? = Nothing

    Public Property ApproxWeightTextBox_Label As Label
    Public Property ApproxWeightTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property CollectionDateDatePicker_Label As Label
    Public Property CollectionDateDatePicker As DatePicker
    Public Property CollectionLocationTextBox_Label As Label
    Public Property CollectionLocationTextBox As NonMaskedTextBox
    Public Property DeliveryLocationTextBox_Label As Label
    Public Property DeliveryLocationTextBox As NonMaskedTextBox
    Public Property DeliveryServiceLevelIDComboBox_Label As Label
    Public Property DeliveryServiceLevelIDComboBox As ComboBox
    Public Property LinePriceTextBox_Label As Label
    Public Property LinePriceTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property NoOfCasesTextBox_Label As Label
    Public Property NoOfCasesTextBox As MaskedNumericTextBox(Of Integer)
    Public Property NoOfPalletsTextBox_Label As Label
    Public Property NoOfPalletsTextBox As MaskedNumericTextBox(Of Integer)
    Public Property NoteTextBox_Label As Label
    Public Property NoteTextBox As NonMaskedTextBox
    Public Property RedsExcVATTextBox_Label As Label
    Public Property RedsExcVATTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ReleaseCodeTextBox_Label As Label
    Public Property ReleaseCodeTextBox As NonMaskedTextBox
    Public Property CurrencyCodeTextBox_Label As Label
    Public Property CurrencyCodeTextBox As NonMaskedTextBox
    Public Property RelatedPurchaseOrderIDSelector_Label As Label
    Public Property RelatedPurchaseOrderIDSelector As NonMaskedTextBox
    Public Property RelatedPurchaseOrderIDSelector_Button As Button
    ''' <summary>
    ''' Has no initializer, but as Integer? it still starts as Nothing.
    ''' </summary>
    Public Property RelatedPurchaseOrderID As Integer?
    Public Property ScheduledDeliveryDateDatePicker_Label As Label

    ''' <summary>
    ''' Last of the bound controls; like every input above, it is created in the constructor with
    ''' the "Purchases" group and SecurityGroupChecked.
    ''' </summary>
    Public Property ScheduledDeliveryDateDatePicker As DatePicker
#End Region

End Class 'Fields

End Namespace
