Imports System.Globalization
Imports System.Text.RegularExpressions
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>Reads the loosely typed arguments of the section members and formats values for both renderers.</summary>
    Friend Module ReportValues

        ''' <summary>The name of an enum value (flags joined by ", ").</summary>
        Friend Function EnumName(value As Object) As String
            ' Converts the loosely typed arguments that the section constructors and Add methods
            ' receive into names, nullable alignments, a SummaryKind and flags, and converts cell
            ' values and .NET composite formats into display text and Excel number formats.
            ' Enum-like values are matched by their ToString name, so any enum or string with a
            ' matching member name is accepted. FormatValue supplies the list item texts in
            ' ListSectionColumn.AddItem, and ExcelFormat supplies the number formats that
            ' XlsxRenderer writes, so both read the same "{0:...}" strings stored on columns and
            ' items.
            If value Is Nothing Then Return Nothing
            Return value.ToString()
        End Function

        ''' <summary>The name of a spacer type; an Integer is read as a SpacerType.</summary>
        Friend Function SpacerName(value As Object) As String
            If value Is Nothing Then Return Nothing
            If TypeOf value Is [Enum] Then Return value.ToString()
            ' Integer, Short and Long are cast to SpacerType and named by that enum; a Short or
            ' Long is narrowed by CInt first.
            If TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Long Then Return CType(CInt(value), SpacerType).ToString()
            Return value.ToString()
        End Function

        Friend Function FirstText(ParamArray values As String()) As String
            ' Returns the first argument that is not Nothing, so an empty string is returned as it
            ' is; only Nothing is skipped.
            For Each v In values
                If v IsNot Nothing Then Return v
            Next
            Return Nothing
        End Function

        Friend Function ToAlignment(value As Object) As AlignmentH?
            If value Is Nothing Then Return Nothing
            ' Matching is by name, so members of any alignment enum named Right, Center or Left
            ' (and the string "Centre") map the same way.
            Select Case value.ToString()
                Case "Right" : Return AlignmentH.Right
                Case "Center", "Centre" : Return AlignmentH.Center
                Case "Left" : Return AlignmentH.Left
            End Select
            ' An Integer's text is digits, which match no case above, so it is cast to AlignmentH
            ' by value; any other unmatched value gives Nothing.
            If TypeOf value Is Integer Then Return CType(CInt(value), AlignmentH)
            Return Nothing
        End Function

        Friend Function IsSummaryEnum(value As Object) As Boolean
            ' AddColumn uses this to spot a summary enum passed in the column-type slot.
            Return TypeOf value Is ColumnSummaryType OrElse TypeOf value Is ColumnSummaryTypes
        End Function

        Friend Function ToSummary(value As Object) As SummaryKind
            If value Is Nothing Then Return SummaryKind.None
            ' Only these four names map to Sum; every other name, Nothing included, gives None.
            Select Case value.ToString()
                Case "Sum", "SumCurrency", "Summary_Total", "Total" : Return SummaryKind.Sum
            End Select
            Return SummaryKind.None
        End Function

        Friend Function IsYesNoType(value As Object) As Boolean
            If value Is Nothing Then Return False
            ' A column type with one of these names makes the column show Yes/No text.
            Select Case value.ToString()
                Case "Bit", "Boolean", "BooleanYesNo", "YesNo", "CheckBox" : Return True
            End Select
            Return False
        End Function

        Friend Function IsBooleanText(text As String) As Boolean
            Dim b As Boolean
            ' TryParse accepts "True" or "False" in any letter case; the parsed value itself is
            ' thrown away.
            Return Boolean.TryParse(text, b)
        End Function

        Friend Function IsNumber(value As Object) As Boolean
            ' Only these seven types count as numbers; SetCell keeps them as typed numeric cells.
            Return TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse
                   TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single OrElse
                   TypeOf value Is Byte
        End Function

        ''' <summary>
        ''' The text of a value: a .NET composite format ("{0:c2}") in the current culture; Booleans as Yes/No
        ''' ("YesNull": Yes or blank); Nothing/DBNull as blank.
        ''' </summary>
        Friend Function FormatValue(value As Object, format As String) As String
            ' Nothing and DBNull both give a blank, so missing data never shows as text.
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If TypeOf value Is Boolean Then
                ' With "YesNull", False gives a blank instead of "No".
                If format = "YesNull" Then Return If(CBool(value), "Yes", "")
                Return If(CBool(value), "Yes", "No")
            End If
            ' The format is applied only when it contains a "{0" placeholder; a bare "c2" is
            ' ignored and the value falls through to the plain conversions below.
            If Not String.IsNullOrEmpty(format) AndAlso format.Contains("{0") Then
                Try
                    ' A format that String.Format rejects, such as "{1}" with only one argument,
                    ' throws FormatException, which is swallowed so the value falls through to the
                    ' plain conversions.
                    Return String.Format(CultureInfo.CurrentCulture, format, value)
                Catch ex As FormatException
                End Try
            End If
            If TypeOf value Is Date Then
                Dim d = CDate(value)
                ' A value at exactly midnight is shown as a date only; any other time of day
                ' appends hours and minutes.
                Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("dd/MM/yyyy"), d.ToString("dd/MM/yyyy HH:mm"))
            End If
            ' Other values use the current culture without grouping, for example Decimal 1234.5
            ' gives "1234.5" in an English culture.
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' The Excel number format for a .NET composite format: c2 -> "£"#,##0.00 (current culture's symbol),
        ''' n0 -> #,##0, f0 -> 0, p1 -> 0.0%, dates with M/H lower-cased; Nothing when there is none.
        ''' </summary>
        Friend Function ExcelFormat(format As String) As String
            If String.IsNullOrEmpty(format) Then Return Nothing
            ' Only a format that is one whole "{0:...}" placeholder is translated; "Total: {0:c2}"
            ' gives Nothing.
            Dim m = Regex.Match(format, "^\{0:(.*)\}$")
            If Not m.Success Then Return Nothing
            Dim spec = m.Groups(1).Value
            ' A standard .NET specifier is one letter with optional precision digits, such as "c2"
            ' or "N".
            Dim std = Regex.Match(spec, "^([cCnNfFpPdD])(\d*)$")
            If std.Success Then
                ' A missing precision defaults to 2: "{0:p}" gives "0.00%", while "{0:n0}" gives
                ' "#,##0".
                Dim digits = If(std.Groups(2).Value = "", 2, CInt(std.Groups(2).Value))
                Dim dec = If(digits > 0, "." & New String("0"c, digits), "")
                Select Case Char.ToUpperInvariant(std.Groups(1).Value(0))
                    ' The currency symbol is wrapped in quotes so Excel shows it as literal text
                    ' before the number pattern.
                    Case "C"c : Return """" & CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & """#,##0" & dec
                    Case "N"c : Return "#,##0" & dec
                    Case "F"c : Return "0" & dec
                    Case "P"c : Return "0" & dec & "%"
                    ' "d" or "D", which the pattern above also accepts, reaches this branch and
                    ' gives "0".
                    Case Else : Return "0"
                End Select
            End If
            ' Any other spec containing date or time letters is treated as a custom date pattern:
            ' "dd/MM/yyyy HH:mm" becomes "dd/mm/yyyy hh:mm".
            If Regex.IsMatch(spec, "[dMyHhms]") Then Return spec.Replace("M", "m").Replace("H", "h")
            ' Other custom specs, such as "#,##0.0", are passed through unchanged as Excel
            ' formats.
            Return spec
        End Function

        ''' <summary>Points of space after a section for a spacer type.</summary>
        Friend Function SpacerPoints(name As String) As Double
            Select Case name
                Case Nothing, "None" : Return 0
                Case "Mini" : Return 3
                Case "Small", "Narrow_1x" : Return 5
                Case "Medium" : Return 12
                Case "Large", "LG", "DoubleLine", "A_Full_Line_Break", "EndOfReport" : Return 18
                ' Any spacer name not listed above gets 9 points.
                Case Else : Return 9
            End Select
        End Function

        ''' <summary>A file name made of the document name with characters the file system refuses replaced.</summary>
        Friend Function SafeFileName(name As String) As String
            ' A blank or whitespace-only name falls back to "Report"; other names are trimmed
            ' before replacement.
            Dim text = If(String.IsNullOrWhiteSpace(name), "Report", name.Trim())
            ' The invalid set comes from the running platform, so the same name can come out
            ' differently on different systems; each invalid character becomes "_", for example
            ' "Q1/Q2" becomes "Q1_Q2".
            For Each c In IO.Path.GetInvalidFileNameChars()
                text = text.Replace(c, "_"c)
            Next
            Return text
        End Function
    End Module
End Namespace
