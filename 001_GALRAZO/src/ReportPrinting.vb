' Builds a printable report as text made of brace-delimited command tokens, kept in two buffers:
' SubHeadingText takes heading and drawing commands, and ColumnsText takes column headers, totals
' rows and page padding. The font, bold and underline setters each append their token to
' SubHeadingText and also keep it in H_Two, H_Three, H_One or HeadingUnderLineText.
' AddReportingColumns puts those kept tokens in front of each column header, so styles must be set
' before the column they should affect is added. NextPage pads ColumnsText with blank lines up to
' a page boundary, using LinePrinted to remember where earlier pages ended.
Partial Public Class ReportPrinting
    ''' <summary>
    ''' Line count at which the current page starts; NextPage adds one whole page to it on each
    ''' call, so RowWithPending minus this value is the count of lines on the current page.
    ''' </summary>
    Private LinePrinted As Long
    Private ColumnsText As String = ""

    Public ReportPageLandscape As Boolean = False
    Public P_CompanyHeader As String = ""

    Public EnabledHorizontalLines As Boolean = True
    Public EnabledVerticleLines As Boolean = True
    Public EnabledPrintBorder As Boolean = True
    Public EnabledWrapping As Boolean = True

    Public EnableBringForwardTotal As Boolean = False
    Public CalculateColumnPosition As Boolean = False

    Private SubHeadingText As String
    Private H_Two As String
    Private H_Three As String
    Private H_One As String
    Private HeadingUnderLineText As String

    Private RowWiseHorizontal As Boolean
    Private UnderLineText(100, 100) As String
    Private SubTotalsON As Integer
    Private UnderLineTillTextOn As Boolean

    Private VerticleLineReportHeight(255) As Double
    Private VerticleLineReportWidth(255) As Double
    Private TempReportHeaderWidth_Row_No As Integer
    Private TempReportHeaderWidth_Column_No As Integer
    Private TempReportHeaderWidth_ColumnName(255) As Double
    Private VerticleBlankMargin As Long

    Private PrintColumnName As Integer = 0

    ''' <summary>
    ''' Uses the same {Text,content,width,alignment} shape that AddReportingColumns builds, so here
    ''' the label is 40 wide and uses alignment L.
    ''' </summary>
    Public CarryForwardText As String = "{Text,Balance Carry Forward To Next Page.,40,L}{PRINT_REPORT_NUMBER}{Next_Page_No,4,C}"
    Public BroughtForwardText As String = "{Text,Balance Brought Forward From Page No.,40,L}{PRINT_REPORT_NUMBER}{Previous_Page_No,4,C}"

    Public SubHeaderText As String
    Public NextPageHeading As String

    Public Sub AddRecordsFont(ByVal P_FontName As String, ByVal P_FontSize As Integer, ByVal P_BoldOn As Boolean)
        ' Replaces any earlier value instead of appending, so only the latest font choice is kept;
        ' the bold token is added only when asked for.
        Me.HeadingFontText = "{FONT_ON," & P_FontName & "," & P_FontSize & "}"
        If P_BoldOn Then Me.HeadingFontText = Me.HeadingFontText & "{BOLD_ON}"
    End Sub

    Private ColumnsTextFont As String
    Private HeadingFontText As String

    Public Sub AddReportingColumns(ByRef ColumnName As String, ByRef Alignment As String, ByRef Width As String, ByRef ShowTotal As Boolean, ByRef VerticleLine As Boolean)
        ' Each header is prefixed with the last font, bold, underline-till-text and underline
        ' tokens in that fixed order; any that was never set is Nothing and adds no text.
        ' NextPageHeading keeps only this prefix, from the latest call.
        Me.ColumnsText = Me.ColumnsText & Me.H_Two & Me.H_Three & Me.HeadingUnderLineText & Me.H_One
        NextPageHeading = Me.H_Two & Me.H_Three & Me.HeadingUnderLineText & Me.H_One

        ' The count is raised before the store, so slot 0 is never filled and slots 1 to 99 hold
        ' the columns; a hundredth column is past the array's end.
        ReportingColumnsCount += 1
        ReportingColumnsArray(ReportingColumnsCount).ColumnName = ColumnName
        ReportingColumnsArray(ReportingColumnsCount).Alignment = Alignment
        ReportingColumnsArray(ReportingColumnsCount).Width = Width
        ReportingColumnsArray(ReportingColumnsCount).ShowTotal = ShowTotal
        ReportingColumnsArray(ReportingColumnsCount).VerticleLine = VerticleLine

        ' For example ColumnName "Amount", Width "12" and Alignment "R" add {TEXT,Amount,12,R}.
        Me.ColumnsText = Me.ColumnsText & "{TEXT," & ColumnName & "," & Width & "," & Alignment & "}"

        If VerticleLine = True Then Me.ColumnsText = Me.ColumnsText & "{VERTICAL_LINE_FULL}"

    End Sub

    Private ReportingColumnsCount As Integer = 0
    Private ReportingColumnsArray(99) As ReportingColumns

    Structure ReportingColumns
        Dim ColumnName As String
        Dim Alignment As String
        Dim Width As String
        Dim ShowTotal As Boolean
        Dim ShowTotalDrCr As Boolean
        Dim VerticleLine As Boolean

    End Structure
    Public Function ShowReportTotals()
        ' The totals row, a full-width line and a line break are added together, so the totals
        ' take exactly one line of ColumnsText.
        Me.ColumnsText = Me.ColumnsText & GetColumnsTotalString() & "{HORIZ_LINE_FULL}" & vbCrLf
    End Function

    Public Sub RowWiseHorizontalRequired(Optional ByVal m_Bool As Boolean = True)
        Me.RowWiseHorizontal = m_Bool
    End Sub

    Public Sub ChangeFont(ByVal P_FontName As String, ByVal P_FontSize As Integer)
        ' The heading buffer gets the font change now, and H_Two carries it to the next column
        ' header.
        Me.SubHeadingText = Me.SubHeadingText & "{FONT_ON," & P_FontName & "," & P_FontSize & "}"
        Me.H_Two = "{FONT_ON," & P_FontName & "," & P_FontSize & "}"
    End Sub

    Public Sub ChangeFontBOLD(ByVal P_Bool As Boolean)
        If P_Bool = True Then
            Me.SubHeadingText = Me.SubHeadingText & "{BOLD_ON}"
            Me.H_Three = "{BOLD_ON}"
        Else
            Me.SubHeadingText = Me.SubHeadingText & "{BOLD_OFF}"
            Me.H_Three = "{BOLD_OFF}"
        End If

    End Sub

    Public Sub NextPage()
        Dim LinesPerPage As Long
        If Me.ReportPageLandscape = False Then
            LinesPerPage = AppGlobals.HardwareSettings.LinesPerPage_Normal
        Else
            LinesPerPage = AppGlobals.HardwareSettings.LinesPerPage_Landscape
        End If

        Dim P_FirstTimeExecution As Boolean = False

        Dim Int As Integer

        Dim TestString As String = ColumnsText

        ' Split returns one piece more than the count of separators it finds, which NextPage
        ' treats as the count of lines written so far.
        Dim RowWithPending As Long = TestString.Split(vbCrLf).Length

        For Int = 1 To (LinesPerPage - (RowWithPending - LinePrinted))

            Me.ColumnsText = Me.ColumnsText & "{BLANK_SPACE,1}" & vbCrLf

        Next


        ' Moves the page start forward by one page, so the next call measures from the boundary
        ' just padded to.
        LinePrinted = LinePrinted + LinesPerPage

        Me.ColumnsText = Me.ColumnsText & "{VERTICAL_LINE_SPACE,4100}" & vbCrLf

    End Sub

    Public Sub PrintHorizontalLine(Optional ByVal SkipNextRow As Boolean = False)
        ' With horizontal lines off, nothing is appended to either buffer.
        If Me.EnabledHorizontalLines = False Then Return
        ' Without SkipNextRow the line goes to the heading buffer; with it, the line goes to the
        ' body buffer.
        If SkipNextRow = False Then
            Me.SubHeadingText = Me.SubHeadingText & "{HORIZ_LINE_FULL}"
        Else
            Me.ColumnsText = Me.ColumnsText & "{HORIZ_LINE_FULL}"
        End If
    End Sub

    Public Sub PrintVerticalLine()
        If Me.EnabledVerticleLines = False Then Return
        Me.SubHeadingText = Me.SubHeadingText & "{VERTICAL_LINE_FULL}"
    End Sub

    Public Sub BlankSpaces(ByVal P_Space As Integer)
        Me.SubHeadingText = Me.SubHeadingText & "{BLANK_SPACE," & P_Space & "}"
    End Sub

    Public Sub BlankVerticalMargin(ByVal P_Space As Integer)
        Me.SubHeadingText = Me.SubHeadingText & "{VERTICAL_LINE_SPACE," & P_Space & "}"
        ' Keeps a running total of all vertical margin requested through this method.
        VerticleBlankMargin += P_Space
    End Sub

    Public Sub TextColorOn(ByVal Color_R As Integer, ByVal Color_G As Integer, ByVal Color_B As Integer)
        Me.SubHeadingText = Me.SubHeadingText & "{COLOR_ON," & Color_R & "," & Color_G & "," & Color_B & "}"
    End Sub

    Public Sub TextColorOFF()
        Me.SubHeadingText = Me.SubHeadingText & "{COLOR_OFF}"
    End Sub

    Public Sub PrintRectangle(ByVal Height As Long, ByVal Width As Long)
        ' The two-argument form uses the Rectangle token; the four-argument form below uses
        ' Rectangle_Manual with corner positions.
        Me.SubHeadingText = Me.SubHeadingText & "{Rectangle," & Height & "," & Width & "}"
    End Sub

    Public Sub PrintRectangle(ByVal Left As Long, ByVal Top As Long, ByVal Right As Long, ByVal Bottom As Long)
        Me.SubHeadingText = Me.SubHeadingText & "{Rectangle_Manual," & Left & "," & Top & "," & Right & "," & Bottom & "}"
    End Sub

    Public Sub TextBackColor(ByVal Height As Long, ByVal Width As Long, ByVal Color_R As Integer, ByVal Color_G As Integer, ByVal Color_B As Integer)
        Me.SubHeadingText = Me.SubHeadingText & "{GRID_COLOR," & Color_R & "," & Color_G & "," & Color_B & "," & Height & "," & Width & "}"
    End Sub

    Public Sub PrintColoredRectangle(ByVal Height As Long, ByVal Width As Long, ByVal Color_R As Integer, ByVal Color_G As Integer, ByVal Color_B As Integer)
        ' Same Rectangle token as PrintRectangle, with the three color values added after the
        ' size.
        Me.SubHeadingText = Me.SubHeadingText & "{Rectangle," & Height & "," & Width & "," & Color_R & "," & Color_G & "," & Color_B & "}"
    End Sub

    Public Sub PrintColoredRectangle(ByVal Left As Long, ByVal Top As Long, ByVal Right As Long, ByVal Bottom As Long, ByVal Color_R As Integer, ByVal Color_G As Integer, ByVal Color_B As Integer)
        Me.SubHeadingText = Me.SubHeadingText & "{Rectangle_Manual," & Left & "," & Top & "," & Right & "," & Bottom & "," & Color_R & "," & Color_G & "," & Color_B & "}"
    End Sub

    Public Sub PrintImage(ByVal ImagePath As String, ByVal ImageWidth As Double, ByVal ImageHeight As Double)
        Me.SubHeadingText = Me.SubHeadingText & "{IMAGE," & ImagePath & "," & ImageWidth & "," & ImageHeight & "}"
    End Sub

    Public Sub UNDER_LINE_TILL_TEXT_ON(ByVal P_Bool As Boolean)
        If P_Bool = True Then
            ' Besides the heading buffer, the token is kept for the prefix of later column
            ' headers.
            Me.SubHeadingText = Me.SubHeadingText & "{UNDER_LINE_TILL_TEXT_ON}"
            Me.HeadingUnderLineText = "{UNDER_LINE_TILL_TEXT_ON}"
        Else
            Me.SubHeadingText = Me.SubHeadingText & "{UNDER_LINE_TILL_TEXT_OFF}"
            Me.HeadingUnderLineText = "{UNDER_LINE_TILL_TEXT_OFF}"
        End If
    End Sub

    Public Sub UnderLine(ByVal P_Bool As Boolean)
        If P_Bool = True Then
            ' H_One keeps this choice, and AddReportingColumns puts it last in each header prefix.
            Me.SubHeadingText = Me.SubHeadingText & "{UNDER_LINE_ON}"
            Me.H_One = "{UNDER_LINE_ON}"
        Else
            Me.SubHeadingText = Me.SubHeadingText & "{UNDER_LINE_OFF}"
            Me.H_One = "{UNDER_LINE_OFF}"
        End If


    End Sub

End Class
