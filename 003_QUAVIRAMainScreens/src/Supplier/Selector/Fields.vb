' Builds the controls and grid layout for a supplier selection screen and holds the filter values
' it uses. The constructor creates the header labels, the Cancel and Clear footer buttons, a
' required search text box and the grid columns, then the grid itself. The columns are shared
' properties of the nested Grid_Columns structure, and the grid receives only that structure's
' type, so every column must be assigned before the Grid is constructed. SupplierID, SupplierName,
' Main_IsActiveFilter and HasFiltersChanged are plain state that this class never sets itself.
Option Explicit On
Option Strict On
Option Compare Binary

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common.DAL.Fields
Imports QUAVIRA.Common.DAL.Silos

Namespace Supplier.Selector

Public Class Fields
	Implements IFields

#Region "HEADER / FOOTER FIELDS"

	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
	Public Property MainClearButton As Button
	Public Property MainCancelButton As Button

#End Region

#Region "GENERIC FIELDS"

	Public Property HasFiltersChanged As Boolean

#End Region

#Region "MAIN GRID FILTER FIELDS"
	'Controls on the filters

	Public Property SearchTextBox_Label As Label
	Public Property SearchTextBox As NonMaskedTextBox

	'Filter Variables
	Public Property SupplierID As Integer? = Nothing
	Public Property SupplierName As String = Nothing
	Public Property Main_IsActiveFilter As Boolean

#End Region

#Region "GRID"

	Public Property Grid As Grid
	Public Property Grid_Label As Label

	'Grid Columns
	Friend Structure Grid_Columns
		''' <summary>
		''' Shared, so all Fields instances see one set of column definitions, and each new Fields
		''' instance replaces them.
		''' </summary>
		Public Shared Property IsActive As GridColumn
		Public Shared Property SupplierID As GridColumn
		Public Shared Property SupplierName As GridColumn
		Public Shared Property SupplierTypeName As GridColumn

		''' <summary>
		''' Not bound to a data field, so it uses its own key, "GRID_SELECTBUTTON", instead of a
		''' Supplier_Search field name.
		''' </summary>
		Public Shared Property SelectButton As GridColumn
	End Structure


	''' <summary>
	''' Order matters: the header, footer and filter controls come first, then the columns, and the
	''' grid last, because the grid is given GetType(Grid_Columns) and relies on the columns already
	''' being set.
	''' </summary>
	Public Sub New(configuration As Configuration)

		'Header
		HeaderPanelTitleLabel = New Label()
		HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14.0F, False, False)
		HeaderPanelTitleLabel.ForeColor = Color.White
		HeaderPanelTitleLabel.Caption = "Select Supplier"

		HeaderPanelSubTitleLabel = New Label()
		HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12.0F, False, False)
		HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

		'Footer
		MainCancelButton = New Button()
		' The ampersand marks the access key, so Cancel responds to Alt+C and Clear to Alt+L.
		MainCancelButton.Caption = "&Cancel"
		MainCancelButton.DefaultTabStop = False

		MainClearButton = New Button()
		MainClearButton.Caption = "C&lear"
		MainClearButton.DefaultTabStop = False

		'Filters
		SearchTextBox_Label = New Label()
		SearchTextBox_Label.Caption = "Search:"
		' Both the label and the text box use the read-only main filter design permission, so they
		' share one permission setting.
		SearchTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.MAIN_FILTER_READONLY

		SearchTextBox = New NonMaskedTextBox()
		SearchTextBox.Name = "SearchTextBox"
		' Marked required, so the search text is treated as mandatory input.
		SearchTextBox.IsRequired = True
		SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
		SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.MAIN_FILTER_READONLY

		'Grid Columns
		Grid_Columns.IsActive = New GridColumn(Supplier_Search.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.MAIN_FILTER_HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' IsActive and SupplierID are hidden and have no caption. They stay in the grid as data,
		' and SupplierID's field is also passed to the grid constructor.
		Grid_Columns.SupplierID = New GridColumn(Supplier_Search.Fields.SUPPLIERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.MAIN_FILTER_HIDDEN, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Only the name and type columns are visible with captions, shown as "Supplier" and
		' "Type", and both are tied to the "Universal Full Access" group.
		Grid_Columns.SupplierName = New GridColumn(Supplier_Search.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.MAIN_FILTER_VISIBLE, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.SupplierTypeName = New GridColumn(Supplier_Search.Fields.SUPPLIERTYPENAME, ColumnType.Text, "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.MAIN_FILTER_VISIBLE, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' A 55-pixel "Select" button column pinned to the right edge, so it stays in view when the
		' grid scrolls horizontally.
		Grid_Columns.SelectButton = New GridColumn("GRID_SELECTBUTTON", ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.MAIN_FILTER_READONLY, True, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		'Main Grid
		Grid = New Grid("Grid",
						GetType(Grid_Columns),
						Supplier_Search.Fields.SUPPLIERID,
						PermissionType.MAIN_FILTER_READONLY,
						False,
						False,
						False,
						False,
						True,
						False,
						"Universal Full Access",
						False,
						Nothing,
						Nothing,
						Nothing,
						False,
						False)

	End Sub

#End Region

End Class

End Namespace
