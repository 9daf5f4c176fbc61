' Enumerations and constants that the reports pass to the sections. Several callers hand the same
' slot different enums (ColumnType/ColumnTypes/ColumnSummaryType...); the sections read them by name.
Namespace CloudStreet.Reporting.Constants

    Public Enum PageTypes
        A4_Portrait = 0
        A4_Landscape = 1
    End Enum

    ''' <summary>
    ''' Every member from All upward is a distinct power of two, so values can be combined with Or
    ''' and tested with And; the largest, 268435456, is bit 28 and fits the default Integer base
    ''' type.
    ''' </summary>
    <Flags>
    Public Enum AbstractBorderType
        ''' <summary>
        ''' None is the only member with no bits set, so it has to be tested by equality; And-ing
        ''' any value with None always gives zero.
        ''' </summary>
        None = 0
        All = 1
        AllInside = 2
        Bottom = 4
        BottomHeaderOnly = 8
        BottomLine = 16
        BoxWithDoubleHorizontalSpacers = 32
        Columns = 64
        DottedLine = 128
        FullGridWithHeaderFooterBorder = 256
        Full_Border = 512
        Full_Strip_Bold = 1024
        Grid = 2048
        GridBorder = 4096
        Header_Sides_Grid = 8192
        InnerLine = 16384
        Inner_Vertical = 32768
        Line = 65536
        Mini = 131072
        OuterBorder = 262144
        OuterBorderWithVerticalLines = 524288
        OuterBox = 1048576
        OutlineGrid = 2097152
        RoundedThin = 4194304
        RowSeparators = 8388608
        SolidMini = 16777216
        TopLine = 33554432
        Top_Bottom = 67108864
        UL_DL_UR_IL_IR = 134217728
        vbGridCellsTBLR = 268435456
    End Enum
    Public Enum AbstractBorderTypes
        Control = 1
    End Enum
    Public Enum BorderType
        None = 0
        Bottom = 1
        BottomLine = 2
        Light = 3
        TopBottomInsideHorizontalLines = 4
        InnerLine = 5
    End Enum
    Public Enum BorderTypes
        None = 0
    End Enum

    ''' <summary>
    ''' Members after Text take consecutive values in declaration order (Bit = 1 through CheckBox =
    ''' 30), so inserting or reordering members renumbers those after it; ColumnTypes and the module
    ''' constants refer to members by name and follow, but numbers stored elsewhere would not.
    ''' </summary>
    Public Enum ColumnType
        Text = 0
        Bit
        [Boolean]
        BooleanYesNo
        Currency
        DateAndTime
        DateTime
        DateTimeColumn
        [Decimal]
        DecimalFixed
        DecimalMoneyColumn
        DecimalPackSizeColumn
        DecimalValue
        Field
        Int
        [Integer]
        Integer32Column
        MoneyNoColour
        Number
        Numeric
        Numeric2
        [String]
        StringColumn
        StringValue
        TextBox
        TextFixed
        TextNoWrap
        UnitsColumn2Decimal
        VarChar
        YesNo
        CheckBox
    End Enum
    Public Enum ColumnTypes
        ''' <summary>
        ''' Each member takes its number from ColumnType, so converting a ColumnTypes to ColumnType
        ''' gives that member: DateTime_NZ becomes DateTime (6), Number 18, String 21; only the
        ''' names differ, which matters to code that reads names.
        ''' </summary>
        [String] = ColumnType.String
        Number = ColumnType.Number
        DateTime_NZ = ColumnType.DateTime
    End Enum

    Public Enum ColumnSummaryType
        None = 0
        ''' <summary>
        ''' None and Nothing share 0; when two names share a value, Enum.ToString may return either,
        ''' so code that reads the name should accept both.
        ''' </summary>
        [Nothing] = 0
        Count = 1
        Sum = 2
        SumCurrency = 3
        Summary_Total = 4
        Total = 5
    End Enum
    Public Enum ColumnSummaryTypes
        Sum = ColumnSummaryType.Sum
    End Enum

    Public Enum AlignmentH
        Left = 0
        Center = 1
        ''' <summary>
        ''' Centre is an alias of Center (1), so either spelling behaves the same wherever the value
        ''' is compared.
        ''' </summary>
        Centre = 1
        Right = 2
    End Enum

    Public Enum SpacerType
        None = 0
        A_Full_Line_Break
        Auto
        BelowItem
        Bottom
        DoubleLine
        EndOfReport
        FixedOnAllPages
        Full
        LG
        Large
        Line
        Medium
        Narrow_1x
        NewRow
        OneLine
        PreBlankLine
        SingleLine
        Small
        SpaceBefore
        Spacer
        SpacerWithLine
        Standard
        Style_Differ
    End Enum
    Public Enum SpacerTypes
        ''' <summary>
        ''' Mini = 1 is numerically SpacerType.A_Full_Line_Break; only the names tell them apart, so
        ''' converting between the two enums by number changes the meaning.
        ''' </summary>
        Mini = 1
    End Enum

    Public Enum GraphAxisLabelPlacement
        Near = 0
        Far = 1
    End Enum
    Public Enum SeriesType
        Bar = 0
    End Enum
    Public Enum GraphSeriesArrangeMode
        Cluster = 0
    End Enum
    Public Enum GraphItemPosition
        None = 0
        Bottom = 1
    End Enum

    ''' <summary>Module members are promoted into the namespace, so "Imports CloudStreet.Reporting.Constants"
    ''' gives COLUMNTYPE__TEXTBOX etc. unqualified.</summary>
    Public Module ReportConstants
        Public Const COLUMNTYPE__TEXTBOX As ColumnType = ColumnType.TextBox
        Public Const COLUMNTYPE__NUMBER As ColumnType = ColumnType.Number
        Public Const COLUMNTYPE__CHECKBOX As ColumnType = ColumnType.CheckBox
        Public Const COLUMNSUMMARYTYPE__NONE As ColumnSummaryType = ColumnSummaryType.None
        Public Const COLUMNSUMMARYTYPE__SUM As ColumnSummaryType = ColumnSummaryType.Sum
        Public Const ALIGNMENTH__LEFT As AlignmentH = AlignmentH.Left
        Public Const ALIGNMENTH__CENTER As AlignmentH = AlignmentH.Center
        Public Const ALIGNMENTH__RIGHT As AlignmentH = AlignmentH.Right
    End Module
End Namespace
