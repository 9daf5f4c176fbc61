Namespace CloudStreet.WinForms.Controls.Grids

  ''' <summary>
  ''' How a grid column shows and edits its values. The screens use many names; each is one of nine kinds,
  ''' the value of the first name of its group below (ColumnKind reads it).
  ''' </summary>
  Public Enum ColumnType
    ' Text
    ShortString = 0
    [String] = 0
    Text = 0
    TextBox = 0
    TextBoxColumn = 0
    Textbox_ = 0
    TextColumn = 0
    Text_Cell = 0
    Text_Fixed = 0
    Text_Regular = 0
    varchar = 0
    MemoTextBox = 0
    MaskEdit = 0
    Field = 0
    [Data] = 0
    RECORDITEM = 0
    Rendered = 0
    LabelColumn = 0
    Read = 0
    StringOrNumber = 0
    Virtual = 0
    Ignore = 0
    NonUserSelect = 0
    Blank = 0
    ID = 0
    DBKey_NotReassiged = 0
    ' Number
    Number = 1
    Numeric = 1
    Numeric_ = 1
    NumberColumn = 1
    NumberField = 1
    Number_Cell = 1
    NumericColumn = 1
    NumericTextBoxColumn = 1
    [Integer] = 1
    IntegerColumn = 1
    Int32 = 1
    Whole_Number = 1
    [Decimal] = 1
    DecimalColumn = 1
    Decimal_ = 1
    [Double] = 1
    Currency = 1
    Quantity = 1
    ' CheckBox
    CheckBox = 2
    CheckBoxColumn = 2
    Checkbox_ = 2
    Bit = 2
    Bit_CheckBox_Cell = 2
    Bool = 2
    [Boolean] = 2
    Boolean_ = 2
    Flag = 2
    TrueValue = 2
    ' Button
    Button = 3
    ButtonColumn = 3
    Buttons = 3
    Button_Cell = 3
    ActionColumn = 3
    DeleteButton = 3
    SelectButton = 3
    Hyperlink = 3
    ' DropDownButton
    DropDownButton = 4
    DropDown_Button = 4
    DropDown_Button_ = 4
    Drop_Down_Button = 4
    GridDropdownButton = 4
    ButtonDropDownImage = 4
    ' Combo
    ComboBox = 5
    Combo = 5
    ComboBoxColumn = 5
    ComboBoxForeignKey = 5
    Dropdown = 5
    DropdownList = 5
    Drop_Down_List = 5
    LookupColumn = 5
    ReadOnlyLookup = 5
    List = 5
    LISTOFITEMS = 5
    ' Image
    Image = 6
    FlagIcon = 6
    VisibilityStatusIcon = 6
    ' Separator
    Separator = 7
    SeparatorColumn = 7
    ColumnSeparator = 7
    PostSeparator = 7
    ' Hidden
    Hidden = 8
    HiddenBoolean = 8
    HiddenField = 8
    HiddenInteger = 8
    HiddenKey = 8
  End Enum

  ''' <summary>The footer total of a column: None, or the sum of its values (Sum and its other names).</summary>
  Public Enum ColumnSummaryType
    None = 0
    None_ = 0
    Sum = 1
    Sum_ = 1
    Summation = 1
    Total = 1
  End Enum

  ''' <summary>The kind of an item of a drop-down button column's menu; every kind is a plain menu item.</summary>
  Public Enum DropDownButtonMenuItemType
    Standard = 0
    StandardItem = 0
    Normal = 0
    Popup = 0
    Button = 0
  End Enum

End Namespace
