' Holds shared defaults and builders for report headers and footers. GenericHeader fills a
' HeaderProperties with the given texts and font sizes plus a fixed logo and logo scale.
' GenericFooter stamps a FooterProperties with the current run time.
Imports CloudStreet.Reporting.Models
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace Reports
    Friend Module Common

        ''' <summary>
        ''' GenericHeader has no parameter for this, so every header built here scales the logo by
        ''' 1.1. The D suffix makes it a Decimal.
        ''' </summary>
        Public Const LOGO_SCALE_FACTOR = 1.1D
        Public Const TITLE_FONT_SIZE As Double = 13
        Public Const SUBTITLE_FONT_SIZE As Double = 10
        Public Const LEFT_FONT_SIZE As Double = 9
        ''' <summary>
        ''' Untyped constants take their type from the literal, so this is an Integer, which fits
        ''' the Integer? parameter it defaults.
        ''' </summary>
        Public Const LEFT_COLUMN_WIDTH = 200
        Public Const RIGHT_FONT_SIZE As Double = 9

        ''' <summary>
        ''' Generate a common report header.
        ''' </summary>
        Friend Function GenericHeader(titleText As String,
                                      Optional titleFontSize As Double? = TITLE_FONT_SIZE,
                                      Optional subTitleText As String = Nothing,
                                      Optional subTitleFontSize As Double? = SUBTITLE_FONT_SIZE,
                                      Optional leftText As String = Nothing,
                                      Optional leftFontSize As Double? = LEFT_FONT_SIZE,
                                      Optional leftColumnWidth As Integer? = LEFT_COLUMN_WIDTH,
                                      Optional rightText As String = Nothing,
                                      Optional rightFontSize As Double? = RIGHT_FONT_SIZE,
                                      Optional hideSeparatorLine As Boolean = False) As HeaderProperties

            ' Passing Nothing explicitly for an optional nullable size overrides the constant
            ' default and is stored as Nothing. The logo always comes from ReportImage.
            Dim header As HeaderProperties = New HeaderProperties With {
                .Logo = ReportImage,
                .TitleText = titleText,
                .TitleFontSize = titleFontSize,
                .SubTitleText = subTitleText,
                .SubTitleFontSize = subTitleFontSize,
                .LeftText = leftText,
                .LeftFontSize = leftFontSize,
                .LeftColumnWidth = leftColumnWidth,
                .RightText = rightText,
                .RightFontSize = rightFontSize,
                .HideSeparatorLine = hideSeparatorLine,
                .LogoScaleFactor = LOGO_SCALE_FACTOR
            }

            Return header
        End Function

        ''' <summary>
        ''' Generate a common footer.
        ''' </summary>
        Public Function GenericFooter(Optional footerText As String = Nothing) As FooterProperties
            ' SysDateTime.Value is read when the footer is built, so each footer carries the time
            ' of that call.
            Dim footer As FooterProperties = New FooterProperties With {
                .RunDateTime = SysDateTime.Value,
                .FooterText = footerText
            }

            Return footer
        End Function

    End Module
End Namespace
