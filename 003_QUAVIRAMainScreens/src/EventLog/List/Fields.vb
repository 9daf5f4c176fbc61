Imports CloudStreet

Namespace EventLog.List

    ''' <summary>
    ''' Builds every control of the event log list screen inside the constructor: the header labels,
    ''' the filter panel buttons and labels, seven filters with their labels, one grid tab, and the
    ''' grid with its columns. Nothing is created later, so every property is set once New returns.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' The configuration is used only to install the custom key handlers at the end of the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Built in New as a white 14-point label captioned "Event Log", the same text the grid tab
        ''' carries. It is one of only three members bound to IFields through an Implements clause.
        ''' Code that holds a Fields object only through that interface can therefore reach the
        ''' three header labels and none of the filter, tab or grid members.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Exposed through IFields alongside the title and user-info labels. Of the three, it is
        ''' the one whose text is not fixed in New, so whatever subtitle the screen shows has to be
        ''' written into this property by code outside this class.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The caption is computed once, from the current user's display name and role at the
        ''' moment New runs, and stored as a plain string. If the signed-in user or role changes
        ''' while this instance is alive, the label keeps the old text until other code reassigns
        ''' Caption.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Not part of IFields, so callers reach it only through the Fields type. New gives it a
        ''' caption and height 29 but no DesignPermissionType and no event handler. Whatever a Clear
        ''' click should do has to be attached by code outside this class.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Shares height 29 with the other three filter panel buttons, and the same figure is the
        ''' width of the grid's edit button column. New attaches no Click handler, so the filtering
        ''' action is wired up by code outside this class that reads this property.
        ''' </summary>
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Shows "Filters" with ordinary orientation. The collapsed twin differs from it only in
        ''' TextOrientation. Both labels, and the validation label, are given DesignPermissionType
        ''' None immediately after the panel buttons are created.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' This label and the expanded one both exist from the moment New returns. This class sets
        ''' Visible on neither, so which of the two the panel shows at any time is decided entirely
        ''' by code outside this class.
        ''' </summary>
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Captioned "&lt;&lt;", with height 29. The collapse and expand buttons are two separate
        ''' objects with opposite arrows rather than one button whose caption toggles. New sets no
        ''' visibility, permission or handler on either.
        ''' </summary>
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Captioned "&gt;&gt;", the same text as the grid's edit button column. The two are
        ''' unrelated objects, though: this one is a panel Button, and that one is a GridColumn of
        ''' type Button pinned inside the grid.
        ''' </summary>
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Starts with an empty caption and is the only control whose GetFont call passes True as
        ''' its second argument. A message appears only after other code writes into Caption, and
        ''' setting it back to "" leaves the label showing no text again.
        ''' </summary>
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Set to 938 by the property initializer, which Visual Basic runs before the constructor
        ''' body, so the value is already in place while New builds the controls. The type is
        ''' Integer?, so a caller may replace it with Nothing. Nothing in this class reads it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 938

        ''' <summary>
        ''' The last control assigned in New, after Grid, and given a list whose only entry is
        ''' GridTab. The custom key handler call at the end of New is made on this strip alone, so
        ''' it must already exist when that call runs.
        ''' </summary>
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' Named "Grid" and captioned "Event Log". It is built before any filter or column. New
        ''' never adds the Grid control to it; the only tie between them in this file is the name
        ''' string "Grid" that both carry.
        ''' </summary>
        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab

        ''' <summary>
        ''' The only filter marked IsRequired and the only one given a FormatString and a value
        ''' range. Its pattern "dd/MM/yyyy" has no time part and a numeric month, while the grid's
        ''' date columns use "dd MMM yyyy HH:mm", so the filter and the grid format dates
        ''' differently.
        ''' </summary>
        Public Property EventDateFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker

        ''' <summary>
        ''' Captioned "Event Date: *" in white. Like every filter label in New, it sets only
        ''' ForeColor and Caption and never Font, so all seven filter labels use the Label class's
        ''' default font rather than a StyleHelper font.
        ''' </summary>
        Public Property EventDateFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Created with only Name, IsFilter and Height: no items, data source or selected value.
        ''' The list must be filled by code outside this class before the box offers any choice. Its
        ''' base name matches the hidden FilterEventStatusID grid column, although nothing in this
        ''' file links the two.
        ''' </summary>
        Public Property FilterEventStatusIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Captioned "Event Status:", which matches the visible CompositeEventStatusName column
        ''' header "Event Status" apart from the trailing colon.
        ''' </summary>
        Public Property FilterEventStatusIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' One of four filter combo boxes, all built with the same three settings and left empty
        ''' here. Its base name matches the hidden SchedulerID grid column, not the visible
        ''' SchedulerName column.
        ''' </summary>
        Public Property SchedulerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Captioned "Scheduler:", the same word as the SchedulerName column header. Scheduler and
        ''' Schedule differ by one letter throughout this class, so check which pair a change
        ''' belongs to.
        ''' </summary>
        Public Property SchedulerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Its base name is ScheduleID, one letter shorter than SchedulerID above. The two combo
        ''' boxes are separate filters backed by separate hidden columns, ScheduleID and
        ''' SchedulerID.
        ''' </summary>
        Public Property ScheduleIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Captioned "Schedule:", matching the ScheduleName column header "Schedule".
        ''' </summary>
        Public Property ScheduleIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Left empty like the other combo boxes. Its base name matches the hidden JobID grid
        ''' column.
        ''' </summary>
        Public Property JobIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Captioned "Job:", the same word as the header of the visible JobDisplayName column.
        ''' </summary>
        Public Property JobIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The only checkbox filter. Its base name matches the Boolean IsScheduled grid column, the
        ''' one Boolean column that does not feed the dropdown menu.
        ''' </summary>
        Public Property IsScheduledFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

        ''' <summary>
        ''' Captioned "Scheduled Only?:", ending in both a question mark and a colon. Text for this
        ''' label is set here and nowhere else in the class.
        ''' </summary>
        Public Property IsScheduledFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The only free-text filter, and the only one of the seven whose base name has no matching
        ''' Grid_Columns property.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Captioned "Search:". Like the other filter labels it is white and gets
        ''' DesignPermissionType None on the line after it is created.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The type is written as WinForms.Controls.Grids.Grid rather than with the CloudStreet
        ''' prefix the other properties use. It resolves through the file's Imports CloudStreet, as
        ''' the short WinForms names inside New do. It is assigned after every Grid_Columns property
        ''' and before Tabs.
        ''' </summary>
        Public Property Grid As WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Runs as one fixed sequence: header labels, filter panel controls, the seven filters and
        ''' their labels, the hidden columns, the visible columns, the two button columns, the grid,
        ''' the tab strip, and finally the key handlers. configuration is not checked for Nothing;
        ''' it is stored and handed on to UseCustomKeyHandlers unchanged.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            ' Stored first but read only once, in the last statement of New, so the value in place
            ' at that moment is what the tab strip receives.
            _cfg = configuration

            'HeaderPanel
            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Event Log"}
            ' Created without a caption, unlike the other two header labels. Until outside code
            ' sets one, it shows whatever caption a new Label starts with.
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}
            ' Because AutoSize is off, the label keeps the bounds the layout gives it, and
            ' TopRight aligns the text inside them. It does not grow to fit the text. If either
            ' value is Nothing, the & operator treats it as an empty string, so the caption still
            ' builds, for example as " - " followed by the role.
            HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label With {.Caption = WinForms.Settings.CurrentUser.DisplayName & " - " & WinForms.Settings.CurrentUser.UserRole, .AutoSize = False, .Font = WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Drawing.Color.White, .TextAlignment = ContentAlignment.TopRight}

            'FilterPanel
            FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White}
            ' Same caption and font as the expanded label, but drawn with vertical text
            ' orientation.
            FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
            ' Built right after the two "Filters" labels. It is the first of the four panel
            ' buttons, all of which use height 29.
            FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            ' Mirror of the collapse button, with the arrow reversed. Neither button is connected
            ' to the other here, so keeping their states consistent is left to code outside this
            ' class.
            FilterPanelExpandButton = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            ' Under the Windows Forms convention, & marks the access key: Alt+F for Filter and
            ' Alt+L for Clear. The two buttons must not share a letter, which is why Clear uses
            ' its second letter.
            FilterPanelFilterButton = New WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            ' Created after the Filter button. Both action buttons share height 29 with the
            ' collapse and expand buttons, and none of the four receives a DesignPermissionType in
            ' New.
            FilterPanelClearButton = New WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' The caption starts empty. The three-argument FromArgb sets red, green and blue with
            ' alpha 255, so the text is fully opaque.
            Filter_ValidationLabel = New WinForms.Controls.Labels.Label With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

            'FilterPanel
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' These statements only change DesignPermissionType on the ControlPermissions object
            ' the label already holds. They rely on that object being present right after
            ' construction; if it were Nothing, the assignment would throw a
            ' NullReferenceException here.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' The validation label gets the same value as the two "Filters" labels. Apart from the
            ' seven filters and their labels, these three labels are the only filter panel
            ' controls given a DesignPermissionType in New.
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

            'TAB - Grid
            GridTab = New WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Event Log"}
            ' The tab is not given design permission None. It gets the security group "System"
            ' instead, the same group string used by the grid, the visible columns, the edit
            ' button and the menu items.
            GridTab.ControlPermissions.SecurityGroup = "System"
            ' CDate parses with the current culture, but "01/01/1900" and "01/01/2050" read the
            ' same whether day or month comes first. That keeps the range the same on any machine,
            ' where a day above 12 would not. IsRequired matches the asterisk in the label caption
            ' below.
            EventDateFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "EventDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ' Each filter control and each filter label gets its permission on the line right
            ' after it is created. A new filter added without its own permission line keeps
            ' whatever setting a fresh control starts with instead of None.
            EventDateFilterDatePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Only this filter label carries an asterisk, matching the date picker being the only
            ' control marked IsRequired.
            EventDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Event Date: *"}
            ' Set to the same None value as the picker, so the date picker and its label are
            ' treated alike, as every filter control is paired with its label below.
            EventDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Each filter control's Name repeats its property name, and all seven are marked
            ' IsFilter with height 23.
            FilterEventStatusIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FilterEventStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' The permission is set on the property just assigned on the line above. Swapping the
            ' two lines would read the property before assignment and throw.
            FilterEventStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Paired with the combo box above by name and position only; no property on the combo
            ' box refers to its label.
            FilterEventStatusIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Event Status:"}
            ' Same None value as every other filter label. All fourteen filter controls and labels
            ' share this setting.
            FilterEventStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Created with the same three settings as the other combo boxes. Its Name string must
            ' match the property name by hand, since nothing derives one from the other.
            SchedulerIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SchedulerIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Same permission pattern as the event status box.
            SchedulerIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' White caption "Scheduler:" with no font set, matching the other filter labels.
            SchedulerIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Scheduler:"}
            SchedulerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Name string "ScheduleIDFilterComboBox" repeats the property name, as every filter
            ' control's Name does.
            ScheduleIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ScheduleIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Same None permission as the other filter controls.
            ScheduleIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Label for the schedule combo box, built like every other filter label.
            ScheduleIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Schedule:"}
            ScheduleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' The last of the four filter combo boxes, created with the same Name, IsFilter and
            ' Height settings as the others.
            JobIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "JobIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Set like the other filter controls, directly after creation.
            JobIDFilterComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Caption is one word plus a colon, the shortest filter caption here.
            JobIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Job:"}
            JobIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' The checkbox gets Name, IsFilter and Height like the combo boxes. No initial Checked
            ' value is set in New.
            IsScheduledFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsScheduledFilterCheckBox", .IsFilter = True, .Height = 23}
            ' Same None permission as the combo boxes, so the checkbox filter is not treated
            ' differently from the list filters.
            IsScheduledFilterCheckBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' Label for the only Boolean filter.
            IsScheduledFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Scheduled Only?:"}
            IsScheduledFilterCheckBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' A NonMaskedTextBox rather than a masked one, so its text carries no input mask. No
            ' initial text is set here.
            DBSearchTextFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            ' The last filter control given DesignPermissionType None before the column
            ' definitions begin.
            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
            ' The last filter label; after it New moves on to the grid columns.
            DBSearchTextFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Search:"}
            ' Closes the filter section. No filter property is touched again in New after this
            ' line.
            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None

            ' The six COLUMN_ flag columns use literal names, whereas the data columns from
            ' EventDate on take their names from EventLog_List.Fields constants. Renaming a DAL
            ' constant therefore moves the data columns with it, but these six stay as written.
            ' All non-visible columns pass Nothing for the caption and PermissionType.Write. The
            ' visible ones pass a caption, PermissionType.Read and the group "System".
            Grid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID",
                                                                                 WinForms.Controls.Grids.ColumnType.Flag,
                                                                                 Nothing,
                                                                                 Nothing,
                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                 WinForms.Security.PermissionType.Write,
                                                                                 False, False, False, False,
                                                                                 Nothing, Nothing, Nothing, Nothing,
                                                                                 WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                 Nothing, False, Nothing,
                                                                                 ContentAlignment.MiddleLeft,
                                                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Identical to COLUMN_ISVALID except for the name string. The six literal-named flag
            ' columns share one argument list apart from COLUMN_ERRORBUTTON's width and pin, so a
            ' change meant for all of them has to be repeated in each call.
            Grid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED",
                                                                                    WinForms.Controls.Grids.ColumnType.Flag,
                                                                                    Nothing,
                                                                                    Nothing,
                                                                                    Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                    WinForms.Security.PermissionType.Write,
                                                                                    False, False, False, False,
                                                                                    Nothing, Nothing, Nothing, Nothing,
                                                                                    WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                    Nothing, False, Nothing,
                                                                                    ContentAlignment.MiddleLeft,
                                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Another copy of the hidden flag pattern. Each constructor call spells out the full
            ' argument list, so an edit to one column is not carried over to the others.
            Grid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED",
                                                                                   WinForms.Controls.Grids.ColumnType.Flag,
                                                                                   Nothing,
                                                                                   Nothing,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                   WinForms.Security.PermissionType.Write,
                                                                                   False, False, False, False,
                                                                                   Nothing, Nothing, Nothing, Nothing,
                                                                                   WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                   Nothing, False, Nothing,
                                                                                   ContentAlignment.MiddleLeft,
                                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same arguments as the flag columns above. The Grid receives these only as Shared
            ' properties on Grid_Columns, so a flag column left unassigned here would stay Nothing
            ' on that type.
            Grid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG",
                                                                                   WinForms.Controls.Grids.ColumnType.Flag,
                                                                                   Nothing,
                                                                                   Nothing,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                   WinForms.Security.PermissionType.Write,
                                                                                   False, False, False, False,
                                                                                   Nothing, Nothing, Nothing, Nothing,
                                                                                   WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                   Nothing, False, Nothing,
                                                                                   ContentAlignment.MiddleLeft,
                                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column pinned to the left, and the only hidden flag column given a
            ' width, 21. All the other flag columns pass Nothing for width and are not pinned.
            Grid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON",
                                                                                     WinForms.Controls.Grids.ColumnType.Flag,
                                                                                     Nothing,
                                                                                     21,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.Left,
                                                                                     WinForms.Security.PermissionType.Write,
                                                                                     False, False, False, False,
                                                                                     Nothing, Nothing, Nothing, Nothing,
                                                                                     WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                     Nothing, False, Nothing,
                                                                                     ContentAlignment.MiddleLeft,
                                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last of the six literal-named flag columns, and the last property declared under
            ' 'Flag Columns' in the structure.
            Grid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT",
                                                                                   WinForms.Controls.Grids.ColumnType.Flag,
                                                                                   Nothing,
                                                                                   Nothing,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                   WinForms.Security.PermissionType.Write,
                                                                                   False, False, False, False,
                                                                                   Nothing, Nothing, Nothing, Nothing,
                                                                                   WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                   Nothing, False, Nothing,
                                                                                   ContentAlignment.MiddleLeft,
                                                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From here on, column names come from the EventLog_List.Fields constants instead of
            ' literals.
            Grid_Columns.EventDate = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.EVENTDATE,
                                                                            WinForms.Controls.Grids.ColumnType.Flag,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                            WinForms.Security.PermissionType.Write,
                                                                            False, False, False, False,
                                                                            Nothing, Nothing, Nothing, Nothing,
                                                                            WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                            Nothing, False, Nothing,
                                                                            ContentAlignment.MiddleLeft,
                                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column uses the same EVENTLOGID field constant that the grid constructor
            ' receives as its key field. Changing one without the other leaves the grid's key
            ' pointing at a field the columns do not name.
            Grid_Columns.EventLogID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID,
                                                                             WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                             Nothing,
                                                                             Nothing,
                                                                             Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                             WinForms.Security.PermissionType.Write,
                                                                             False, False, False, False,
                                                                             Nothing, Nothing, Nothing, Nothing,
                                                                             WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                             Nothing, False, Nothing,
                                                                             ContentAlignment.MiddleLeft,
                                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A HiddenKey column like EventLogID. Only EventLogID's field constant is passed to
            ' the Grid constructor, so this column is a second hidden key-type column, not the
            ' grid's key field.
            Grid_Columns.FilterEventStatusID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.FILTEREVENTSTATUSID,
                                                                                      WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                                      Nothing,
                                                                                      Nothing,
                                                                                      Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                      WinForms.Security.PermissionType.Write,
                                                                                      False, False, False, False,
                                                                                      Nothing, Nothing, Nothing, Nothing,
                                                                                      WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                      Nothing, False, Nothing,
                                                                                      ContentAlignment.MiddleLeft,
                                                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasDropdown is passed as the final argument of GridDropdownButton, so it must stay
            ' assigned before that column is built.
            Grid_Columns.HasDropdown = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.HASDROPDOWN,
                                                                              WinForms.Controls.Grids.ColumnType.Boolean,
                                                                              Nothing,
                                                                              Nothing,
                                                                              Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                              WinForms.Security.PermissionType.Write,
                                                                              False, False, False, False,
                                                                              Nothing, Nothing, Nothing, Nothing,
                                                                              WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                              Nothing, False, Nothing,
                                                                              ContentAlignment.MiddleLeft,
                                                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsBlocked is paired with the "Unblock" menu item of GridDropdownButton and must be
            ' assigned before that column is built.
            Grid_Columns.IsBlocked = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.ISBLOCKED,
                                                                            WinForms.Controls.Grids.ColumnType.Boolean,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                            WinForms.Security.PermissionType.Write,
                                                                            False, False, False, False,
                                                                            Nothing, Nothing, Nothing, Nothing,
                                                                            WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                            Nothing, False, Nothing,
                                                                            ContentAlignment.MiddleLeft,
                                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsInProgress is paired with the "Force Complete" menu item of GridDropdownButton and
            ' must be assigned before that column is built.
            Grid_Columns.IsInProgress = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.ISINPROGRESS,
                                                                               WinForms.Controls.Grids.ColumnType.Boolean,
                                                                               Nothing,
                                                                               Nothing,
                                                                               Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                               WinForms.Security.PermissionType.Write,
                                                                               False, False, False, False,
                                                                               Nothing, Nothing, Nothing, Nothing,
                                                                               WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                               Nothing, False, Nothing,
                                                                               ContentAlignment.MiddleLeft,
                                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsResetable is paired with the "Cancel" menu item of GridDropdownButton and must be
            ' assigned before that column is built.
            Grid_Columns.IsResetable = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.ISRESETABLE,
                                                                              WinForms.Controls.Grids.ColumnType.Boolean,
                                                                              Nothing,
                                                                              Nothing,
                                                                              Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                              WinForms.Security.PermissionType.Write,
                                                                              False, False, False, False,
                                                                              Nothing, Nothing, Nothing, Nothing,
                                                                              WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                              Nothing, False, Nothing,
                                                                              ContentAlignment.MiddleLeft,
                                                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Boolean like HasDropdown, IsBlocked, IsInProgress and IsResetable, but the only one
            ' of these five that is not passed into the dropdown column. Its name matches the
            ' IsScheduledFilterCheckBox filter.
            Grid_Columns.IsScheduled = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.ISSCHEDULED,
                                                                              WinForms.Controls.Grids.ColumnType.Boolean,
                                                                              Nothing,
                                                                              Nothing,
                                                                              Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                              WinForms.Security.PermissionType.Write,
                                                                              False, False, False, False,
                                                                              Nothing, Nothing, Nothing, Nothing,
                                                                              WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                              Nothing, False, Nothing,
                                                                              ContentAlignment.MiddleLeft,
                                                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden key column whose name matches JobIDFilterComboBox. The visible text for a job
            ' comes from the separate JobDisplayName column.
            Grid_Columns.JobID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.JOBID,
                                                                        WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                        WinForms.Security.PermissionType.Write,
                                                                        False, False, False, False,
                                                                        Nothing, Nothing, Nothing, Nothing,
                                                                        WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                        Nothing, False, Nothing,
                                                                        ContentAlignment.MiddleLeft,
                                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden key column for the schedule. Its name matches ScheduleIDFilterComboBox, and
            ' the visible schedule text is in ScheduleName.
            Grid_Columns.ScheduleID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULEID,
                                                                             WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                             Nothing,
                                                                             Nothing,
                                                                             Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                             WinForms.Security.PermissionType.Write,
                                                                             False, False, False, False,
                                                                             Nothing, Nothing, Nothing, Nothing,
                                                                             WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                             Nothing, False, Nothing,
                                                                             ContentAlignment.MiddleLeft,
                                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Hidden key column for the scheduler, matching SchedulerIDFilterComboBox. Note the
            ' one-letter difference from ScheduleID above.
            Grid_Columns.SchedulerID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULERID,
                                                                              WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                              Nothing,
                                                                              Nothing,
                                                                              Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                              WinForms.Security.PermissionType.Write,
                                                                              False, False, False, False,
                                                                              Nothing, Nothing, Nothing, Nothing,
                                                                              WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                              Nothing, False, Nothing,
                                                                              ContentAlignment.MiddleLeft,
                                                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last of the six HiddenKey columns, and the only one with no filter control or
            ' visible column of a matching name in this file.
            Grid_Columns.TrafficLightID = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.TRAFFICLIGHTID,
                                                                                 WinForms.Controls.Grids.ColumnType.HiddenKey,
                                                                                 Nothing,
                                                                                 Nothing,
                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                 WinForms.Security.PermissionType.Write,
                                                                                 False, False, False, False,
                                                                                 Nothing, Nothing, Nothing, Nothing,
                                                                                 WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                 Nothing, False, Nothing,
                                                                                 ContentAlignment.MiddleLeft,
                                                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' JobDisplayName passes Nothing in the fourth position, where the date columns pass
            ' 140, and 200 in the eleventh. ScheduleName, SchedulerName, EventTypeName,
            ' CompositeEventStatusName and UserName follow the same pattern with their own
            ' numbers.
            Grid_Columns.JobDisplayName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.JOBDISPLAYNAME,
                                                                                 WinForms.Controls.Grids.ColumnType.Flag,
                                                                                 "Job",
                                                                                 Nothing,
                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                 WinForms.Security.PermissionType.Read,
                                                                                 False, False, False, False,
                                                                                 200, Nothing, Nothing, "System",
                                                                                 WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                 Nothing, False, Nothing,
                                                                                 ContentAlignment.MiddleLeft,
                                                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' dd MMM yyyy HH:mm gives a two-digit day, the current culture's abbreviated month
            ' name, a four-digit year and a 24-hour clock. Month names therefore follow the user's
            ' culture, and the column never shows AM or PM. EndLocalDateTime, BlockedUntilDateTime
            ' and ScheduleDateTime repeat the same pair of formats and the same width, 140.
            Grid_Columns.StartLocalDateTime = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.STARTLOCALDATETIME,
                                                                                     WinForms.Controls.Grids.ColumnType.Flag,
                                                                                     "Start Date/Time",
                                                                                     140,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                     WinForms.Security.PermissionType.Read,
                                                                                     False, False, False, False,
                                                                                     Nothing, Nothing, Nothing, "System",
                                                                                     WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                     Nothing, False, Nothing,
                                                                                     ContentAlignment.MiddleCenter,
                                                                                     Nothing, Nothing, Nothing,
                                                                                     "dd MMM yyyy HH:mm",
                                                                                     "dd MMM yyyy HH:mm",
                                                                                     Nothing)
            ' Uses the same arguments as StartLocalDateTime apart from the field constant and
            ' caption, so both columns share width 140, centred alignment and the same format
            ' pair.
            Grid_Columns.EndLocalDateTime = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.ENDLOCALDATETIME,
                                                                                   WinForms.Controls.Grids.ColumnType.Flag,
                                                                                   "End Date/Time",
                                                                                   140,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                   WinForms.Security.PermissionType.Read,
                                                                                   False, False, False, False,
                                                                                   Nothing, Nothing, Nothing, "System",
                                                                                   WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                   Nothing, False, Nothing,
                                                                                   ContentAlignment.MiddleCenter,
                                                                                   Nothing, Nothing, Nothing,
                                                                                   "dd MMM yyyy HH:mm",
                                                                                   "dd MMM yyyy HH:mm",
                                                                                   Nothing)
            ' The custom format puts a group separator between digit groups and always shows one
            ' decimal, with a leading zero. For example, 1234.56 shows as "1,234.6" and 0.04 as
            ' "0.0" under a culture that uses a comma separator and a point decimal. "n1" gives
            ' the same one-decimal, grouped layout from the culture's own separators. vbCrLf
            ' splits the header over two lines.
            Grid_Columns.EventSeconds = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.EVENTSECONDS,
                                                                               WinForms.Controls.Grids.ColumnType.Flag,
                                                                               "Duration" & vbCrLf & "(secs)",
                                                                               90,
                                                                               Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                               WinForms.Security.PermissionType.Read,
                                                                               False, False, False, False,
                                                                               Nothing, Nothing, Nothing, "System",
                                                                               WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                               Nothing, False, Nothing,
                                                                               ContentAlignment.MiddleRight,
                                                                               Nothing, Nothing, Nothing,
                                                                               "#####,###,###,###,##0.0",
                                                                               "n1",
                                                                               Nothing)
            ' Like every visible column, it uses ColumnType.Flag, the same type as the hidden flag
            ' columns. It passes 55 in the eleventh position, between the 50 of the short name
            ' columns and JobDisplayName's 200.
            Grid_Columns.CompositeEventStatusName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.COMPOSITEEVENTSTATUSNAME,
                                                                               WinForms.Controls.Grids.ColumnType.Flag,
                                                                               "Event Status",
                                                                               Nothing,
                                                                               Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                               WinForms.Security.PermissionType.Read,
                                                                               False, False, False, False,
                                                                               55, Nothing, Nothing, "System",
                                                                               WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                               Nothing, False, Nothing,
                                                                               ContentAlignment.MiddleLeft,
                                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes 50 in the eleventh position, the same figure as ScheduleName and
            ' SchedulerName. No filter control in this class corresponds to it.
            Grid_Columns.EventTypeName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.EVENTTYPENAME,
                                                                                WinForms.Controls.Grids.ColumnType.Flag,
                                                                                "Event Type",
                                                                                Nothing,
                                                                                Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                WinForms.Security.PermissionType.Read,
                                                                                False, False, False, False,
                                                                                50, Nothing, Nothing, "System",
                                                                                WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                Nothing, False, Nothing,
                                                                                ContentAlignment.MiddleLeft,
                                                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captioned "Username" as one word, while the field constant and property are spelled
            ' UserName. It passes 100 in the eleventh position.
            Grid_Columns.UserName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.USERNAME,
                                                                           WinForms.Controls.Grids.ColumnType.Flag,
                                                                           "Username",
                                                                           Nothing,
                                                                           Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                           WinForms.Security.PermissionType.Read,
                                                                           False, False, False, False,
                                                                           100, Nothing, Nothing, "System",
                                                                           WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                           Nothing, False, Nothing,
                                                                           ContentAlignment.MiddleLeft,
                                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes 50 in the eleventh position. The caption "Schedule" matches the schedule
            ' filter label apart from the colon.
            Grid_Columns.ScheduleName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULENAME,
                                                                               WinForms.Controls.Grids.ColumnType.Flag,
                                                                               "Schedule",
                                                                               Nothing,
                                                                               Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                               WinForms.Security.PermissionType.Read,
                                                                               False, False, False, False,
                                                                               50, Nothing, Nothing, "System",
                                                                               WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                               Nothing, False, Nothing,
                                                                               ContentAlignment.MiddleLeft,
                                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits this header over two lines, as with the duration column.
            Grid_Columns.BlockedUntilDateTime = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.BLOCKEDUNTILDATETIME,
                                                                                       WinForms.Controls.Grids.ColumnType.Flag,
                                                                                       "Blocked Until" & vbCrLf & "Date/Time",
                                                                                       140,
                                                                                       Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                       WinForms.Security.PermissionType.Read,
                                                                                       False, False, False, False,
                                                                                       Nothing, Nothing, Nothing, "System",
                                                                                       WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                       Nothing, False, Nothing,
                                                                                       ContentAlignment.MiddleCenter,
                                                                                       Nothing, Nothing, Nothing,
                                                                                       "dd MMM yyyy HH:mm",
                                                                                       "dd MMM yyyy HH:mm",
                                                                                       Nothing)
            ' The fourth and last date column. It repeats the format pair, width 140 and centred
            ' alignment of the other three.
            Grid_Columns.ScheduleDateTime = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULEDATETIME,
                                                                                   WinForms.Controls.Grids.ColumnType.Flag,
                                                                                   "Schedule Date/Time",
                                                                                   140,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                   WinForms.Security.PermissionType.Read,
                                                                                   False, False, False, False,
                                                                                   Nothing, Nothing, Nothing, "System",
                                                                                   WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                   Nothing, False, Nothing,
                                                                                   ContentAlignment.MiddleCenter,
                                                                                   Nothing, Nothing, Nothing,
                                                                                   "dd MMM yyyy HH:mm",
                                                                                   "dd MMM yyyy HH:mm",
                                                                                   Nothing)
            ' The last visible data column assigned in New, passing 50 in the eleventh position.
            ' It is followed only by the two button columns.
            Grid_Columns.SchedulerName = New WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.SCHEDULERNAME,
                                                                                WinForms.Controls.Grids.ColumnType.Flag,
                                                                                "Scheduler",
                                                                                Nothing,
                                                                                Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                                WinForms.Security.PermissionType.Read,
                                                                                False, False, False, False,
                                                                                50, Nothing, Nothing, "System",
                                                                                WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                Nothing, False, Nothing,
                                                                                ContentAlignment.MiddleLeft,
                                                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This column is pinned to the right with width 29, the same figure as the panel
            ' button heights. It is the only column that passes True in the seventh position. Its
            ' name is in upper-case GRID_ form, unlike "GridDropdownButton" below.
            Grid_Columns.EditEventLogButton = New WinForms.Controls.Grids.GridColumn("GRID_EDITEVENTLOGBUTTON",
                                                                                     WinForms.Controls.Grids.ColumnType.Button,
                                                                                     ">>",
                                                                                     29,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                                     WinForms.Security.PermissionType.None,
                                                                                     True, False, False, False,
                                                                                     Nothing, Nothing, Nothing, "System",
                                                                                     WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                     Nothing, False, Nothing,
                                                                                     ContentAlignment.MiddleLeft,
                                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The three menu items read Grid_Columns.IsInProgress, IsBlocked and IsResetable, and
            ' the last argument reads HasDropdown. A Shared property not yet assigned reads as
            ' Nothing, so all four columns must be created above this statement. Moving this block
            ' higher would hand Nothing to the items and to the dropdown column without any error
            ' at this point.
            Grid_Columns.GridDropdownButton = New WinForms.Controls.Grids.GridColumn("GridDropdownButton",
                                                                                     WinForms.Controls.Grids.ColumnType.Dropdown,
                                                                                     "View Related >>",
                                                                                     100,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                                     WinForms.Security.PermissionType.None,
                                                                                     False, False, False, False,
                                                                                     Nothing, Nothing, Nothing, "Universal Full Access",
                                                                                     WinForms.Controls.Grids.ColumnSummaryType.None,
                                                                                     Nothing, False, Nothing,
                                                                                     ContentAlignment.MiddleLeft,
                                                                                     Nothing, Nothing,
                                                                                     New List(Of WinForms.Controls.Grids.DropDownButtonMenuItem) From
                                                                                     {
                                                                                         New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_AUTOCOMPLETEBUTTON", "Force Complete", Nothing, "GridDropdownButton", "System", False, True, WinForms.Controls.Grids.DropDownButtonMenuItemType.Button, Nothing, Grid_Columns.IsInProgress),
                                                                                         New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON", "Unblock", Nothing, "GridDropdownButton", "System", False, True, WinForms.Controls.Grids.DropDownButtonMenuItemType.Button, Nothing, Grid_Columns.IsBlocked),
                                                                                         New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_DBSCHEDULEJOB_RESETBUTTON", "Cancel", Nothing, "GridDropdownButton", "System", False, True, WinForms.Controls.Grids.DropDownButtonMenuItemType.Button, Nothing, Grid_Columns.IsResetable)
                                                                                     },
                                                                                     Nothing,
                                                                                     Nothing,
                                                                                     Grid_Columns.HasDropdown)

            ' Every Grid_Columns property is assigned above this call, and the grid receives only
            ' the structure's type, not the column objects. Keep any new column assignment above
            ' this line so it is already set when the grid is given the type.
            Grid = New WinForms.Controls.Grids.Grid("Grid",
                                                    GetType(Grid_Columns),
                                                    QUAVIRA.Common.DAL.Silos.EventLog_List.Fields.EVENTLOGID,
                                                    WinForms.Security.PermissionType.None,
                                                    False, False, True, False, False, False,
                                                    "System",
                                                    False, Nothing, Nothing, Nothing, False, False)

            ' The initial tab name "Grid" is the same string as GridTab.Name. Renaming the tab
            ' without changing this argument hands the strip a name that no tab carries.
            Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")

            'Implement custom key handling to avoid conflicts in keystrokes
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Grid_Columns holds no instance data: every member is a Shared property set by the Fields
        ''' constructor. Constructing a second Fields therefore overwrites the columns created by
        ''' the previous one, because both refer to the same shared properties rather than each
        ''' keeping its own set.
        ''' </summary>
        Friend Structure Grid_Columns

            'Flag Columns
            Public Shared Property COLUMN_ISVALID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Assigned in New directly after COLUMN_ISVALID. Like every property in this
            ''' structure, it reads Nothing until the first Fields constructor has run.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Declared in the same order as it is assigned in New. The declaration order and
            ''' assignment order match throughout this structure.
            ''' </summary>
            Public Shared Property COLUMN_ISDELETED As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Assigned before COLUMN_ERRORBUTTON in New, matching the order declared here.
            ''' </summary>
            Public Shared Property COLUMN_ERRORFLAG As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The one flag column built with a width of 21 and pinned left.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The last literal-named flag column. The properties after it are named after
            ''' EventLog_List fields.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Hidden, although it appears before the 'Visible Columns' marker with no header of
            ''' its own. Its column uses ColumnType.Flag, not HiddenKey.
            ''' </summary>
            Public Shared Property EventDate As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Built from the same EVENTLOGID constant that New passes to the Grid constructor.
            ''' </summary>
            Public Shared Property EventLogID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' One of six HiddenKey columns. Its name matches the event status filter combo box.
            ''' </summary>
            Public Shared Property FilterEventStatusID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Read as the final argument when GridDropdownButton is built, so it must be assigned
            ''' before that statement.
            ''' </summary>
            Public Shared Property HasDropdown As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Read by the "Unblock" menu item of GridDropdownButton when that column is built.
            ''' </summary>
            Public Shared Property IsBlocked As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Read by the "Force Complete" menu item of GridDropdownButton when that column is
            ''' built.
            ''' </summary>
            Public Shared Property IsInProgress As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Read by the "Cancel" menu item of GridDropdownButton when that column is built.
            ''' </summary>
            Public Shared Property IsResetable As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' A Boolean column that no menu item reads.
            ''' </summary>
            Public Shared Property IsScheduled As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' HiddenKey, paired by name with the job filter combo box.
            ''' </summary>
            Public Shared Property JobID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' HiddenKey, paired by name with the schedule filter combo box.
            ''' </summary>
            Public Shared Property ScheduleID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' HiddenKey, paired by name with the scheduler filter combo box.
            ''' </summary>
            Public Shared Property SchedulerID As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The last hidden field column. The properties from EventDate to here are declared in
            ''' alphabetical order.
            ''' </summary>
            Public Shared Property TrafficLightID As WinForms.Controls.Grids.GridColumn
            'Visible Columns
            Public Shared Property JobDisplayName As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The first of the four date columns with width 140 and centred text.
            ''' </summary>
            Public Shared Property StartLocalDateTime As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Shares every setting with StartLocalDateTime except its field and caption.
            ''' </summary>
            Public Shared Property EndLocalDateTime As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The only right-aligned column, with width 90 and a two-line header.
            ''' </summary>
            Public Shared Property EventSeconds As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Captioned "Event Status", and it passes 55 in the eleventh position.
            ''' </summary>
            Public Shared Property CompositeEventStatusName As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Captioned "Event Type", and it passes 50 in the eleventh position.
            ''' </summary>
            Public Shared Property EventTypeName As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Captioned "Username", and it passes 100 in the eleventh position.
            ''' </summary>
            Public Shared Property UserName As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Captioned "Schedule", and it passes 50 in the eleventh position.
            ''' </summary>
            Public Shared Property ScheduleName As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' A date column whose header is split over two lines with vbCrLf.
            ''' </summary>
            Public Shared Property BlockedUntilDateTime As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The last of the four date columns.
            ''' </summary>
            Public Shared Property ScheduleDateTime As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The last visible column declared, captioned "Scheduler".
            ''' </summary>
            Public Shared Property SchedulerName As WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Pinned right like GridDropdownButton and assigned just before it in New. Its name is
            ''' the literal "GRID_EDITEVENTLOGBUTTON", not a field constant.
            ''' </summary>
            Public Shared Property EditEventLogButton As WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Built last among the columns because it reads HasDropdown, IsBlocked, IsInProgress
            ''' and IsResetable. It is the only column whose group is "Universal Full Access". Its
            ''' name "GridDropdownButton" is repeated as a literal in all three menu items, so a
            ''' rename has to be made by hand in all four places to keep them equal.
            ''' </summary>
            Public Shared Property GridDropdownButton As WinForms.Controls.Grids.GridColumn

        End Structure

    End Class

End Namespace
