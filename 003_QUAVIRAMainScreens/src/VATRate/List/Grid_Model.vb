' Sets up the VAT rate list screen: its header labels, one tab, Save and Cancel buttons, the grid
' column definitions and the grid itself, plus a module-level holder for the fetched data and an
' empty spawn-parameter class. The Fields constructor builds everything in a fixed order: labels,
' tab, buttons, the shared Grid_Columns entries, then the Grid (given the Grid_Columns type and
' the VATRATEID key), and last the TabStrip. DataBinder reads the column names through
' Fields.Grid_Columns when it adds tracking columns and saves rows. It also stores the fetched VAT
' rates in Grid_DATA.CacheItem, whose IsValid checks the entry against the data layer cache and
' its expiry time.
Imports System.Data.SqlClient
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Security

Namespace VATRate.List

    ''' <summary>
    ''' Holds every control of the screen and needs a Configuration at construction; in this code
    ''' that configuration is only used to wire the tab strip key handlers.
    ''' </summary>
    Public Class Fields

        Implements IFields

#Region " Private Members "

        ''' <summary>
        ''' Kept from the constructor and passed to Tabs.UseCustomKeyHandlers as its last step.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties - Interface Implemenations "
		
		Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Defaults to Nothing and is not assigned anywhere in the constructor.
		''' </summary>
		Public Property AppScreenID As System.Nullable(Of Integer) = Nothing
		''' <summary>
		''' Built at the end of the constructor with GridTab as its only tab.
		''' </summary>
		Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
#End Region

#Region " Properties - Generated "

        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

        Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Created after all Grid_Columns entries are assigned, with the Grid_Columns type, the
        ''' VATRATEID key and the "VAT Rates" security group.
        ''' </summary>
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

#End Region

#Region " Constructor "

        ''' <summary>
        ''' The order matters: the shared column properties are set before the Grid is created with
        ''' the Grid_Columns type, and GridTab exists before the TabStrip wraps it.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "VAT Rates"
				}

            ' Gets a font and colour here but no caption.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
				}

            ' The caption joins the current user's DisplayName and UserRole with " - ", so "A.
            ' User" and "Admin" give "A. User - Admin". AutoSize is off, so TopRight aligns the
            ' text within the label's fixed bounds.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
				}

            ' The Name "Grid" must match the tab name given to the TabStrip at the end of the
            ' constructor.
            Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {
                .Name = "Grid",
                .Caption = "VAT Rates"
			}
            ' "VAT Rates" is repeated as the security group on the tab, the Save button, the
            ' editable columns and the grid; a rename must be applied to every occurrence.
            Me.GridTab.ControlPermissions.SecurityGroup = "VAT Rates"

            ' Unlike the Save button, Cancel gets no SecurityGroup.
            Me.GridCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
			}

            ' Marked as a data action. Its security group is set just below, the same as the
            ' tab's.
            Me.GridSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
			}
            Me.GridSaveButton.ControlPermissions.SecurityGroup = "VAT Rates"

            ' Internal TextBox tracking columns. Refresh_Grid adds DataColumns with these names to
            ' the fetched table: IsValid defaults True, HasChanged and IsDeleted default False.
            ' Grid_Save picks rows by HasChanged and IsDeleted.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' No DataColumn is added for this one. Refresh_Grid switches its DesignPermissionType
            ' to ReadOnly when at least one error row was placed back on the grid, and to Hide
            ' otherwise. It is 21 wide and pinned left.
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Grid_Save fills it with the middle tier's user error message. When a row has gone
            ' missing, Refresh_Grid shows the text from its first "*" onward.
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden key column. Refresh_Grid uses it to match error rows to fetched rows. An
            ' error row whose ID is Nothing is treated as newly added and inserted at index 0.
            Grid_Columns.VATRateID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.VATRATEID, CloudStreet.WinForms.Controls.Grids.ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Internal, False, False, False, False, Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The VAT type, rate and dates are the columns users edit (the type from the VAT types
            ' list); the key column stays Hidden and Current is worked out by the database.
            Grid_Columns.VATTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.VATTYPEID, CloudStreet.WinForms.Controls.Grids.ColumnType.ComboBox, "VAT Type", 150, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.VATType.Fields.VATTYPEID, QUAVIRA.Common.DAL.Silos.VATType.Fields.VATTYPENAME, Nothing, Nothing, Nothing, Nothing)
            ' Grid_Save reads this column as Decimal? and passes it to VATRate.Save together with
            ' the two dates, the ID and the type ID.
            Grid_Columns.VATRate = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.VATRATE, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Rate %", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
            ' A TextBox column, although Grid_Save reads its value as Date?.
            Grid_Columns.DateFrom = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.DATEFROM, CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, "Date From", 100, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, True, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Also read as Date? by Grid_Save, so an empty value reaches Save as Nothing.
            Grid_Columns.DateTo = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.DATETO, CloudStreet.WinForms.Controls.Grids.ColumnType.TextBox, "Date To", 100, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ReadOnly and never passed to Save by Grid_Save.
            Grid_Columns.IsCurrent = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.VATRate.Fields.ISCURRENT, CloudStreet.WinForms.Controls.Grids.ColumnType.CheckBox, "Current?", 70, Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned right, 22 wide, Edit permission, in the "VAT Rates" group.
            Grid_Columns.DeleteButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "VAT Rates", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The key field passed here is the same VATRATEID name used for the hidden
            ' VATRateID column, so renaming one requires renaming the other.
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.VATRate.Fields.VATRATEID, CloudStreet.WinForms.Security.PermissionType.Edit, False, False, False, False, False, False, "VAT Rates", True, Nothing, Nothing, Nothing, False, False)
            ' The default tab name "Grid" must equal GridTab.Name.
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)(New CloudStreet.WinForms.Layout.Tabs.Tab() {Me.GridTab}), "Grid")
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region

        ''' <summary>
        ''' These column definitions are marked Internal, apart from the edited columns and delete button,
        ''' which use Edit.
        ''' </summary>
        Friend Structure Grid_Columns

#Region " Managed Columns "

            ''' <summary>
            ''' Shared properties, so each new Fields instance overwrites the same column objects
            ''' that DataBinder reads.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The only managed column with no matching DataColumn added in Refresh_Grid.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

#End Region

#Region " VATRate Fields "
			
			''' <summary>
			''' Its column name, VATRATEID, is also the grid's key field.
			''' </summary>
			Public Shared Property VATRateID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property VATTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property VATRate As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property DateFrom As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property DateTo As CloudStreet.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsCurrent As CloudStreet.WinForms.Controls.Grids.GridColumn
#End Region

#Region " Grid Action Columns "

            Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn

#End Region

        End Structure

    End Class

#Region " Grid_DATA - Module Variable CacheItem "

	
''' <summary>
''' A module, so there is one CacheItem for the whole application, not one per screen instance.
''' Refresh_Grid assigns it from VATRate.Get before checking Success.
''' </summary>
Module Grid_DATA  
	
	Public Property CacheItem As CacheItem
	
	''' <summary>
	''' Returns True only when an entry is held, the data layer still knows its CacheItemID, and its
	''' expiry is later than now.
	''' </summary>
	Public Function [IsValid]() As Boolean

        ' A missing entry returns False without calling the data layer.
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or, not OrElse, is used, so CacheExists is called even when the expiry check alone would
        ' decide. An expiry equal to DateTime.Now counts as expired because of <=.
        If (QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VATRate.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
            ' Clearing the entry makes later calls stop at the Nothing check until Refresh_Grid
            ' stores a new one.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function
		
End Module

#End Region

    ''' <summary>
    ''' Both interface flags default to False, and nothing in this code sets them.
    ''' </summary>
    Public Class SpawnParameters

        Implements ISpawnParameters

#Region " Properties "

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

    End Class

End Namespace
