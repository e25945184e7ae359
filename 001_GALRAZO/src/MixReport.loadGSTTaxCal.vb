' Builds a one-screen GST tax calculation in a ListView, with opening, input, output and payable
' rows. It first sets up the columns and header label, and then runs three opening-balance queries
' on master1 and two date-bounded sum queries on gstsummary. It nets them into a payable row. The
' shared flags tmpentercnt and reportAbort, and the ByRef ReportReload, tie this method to its
' caller. Every path, finished or cut short, ends at the AbortReportLoading label, which hides the
' progress bar.
Imports ADODB
Imports GALRAZO.CLS
Partial Public Class MixReport
    Public Sub loadGSTTaxCal(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ProgRow As Long
        ' With the refresh box ticked and a load already done, nothing is rebuilt: the list keeps
        ' its rows and control jumps straight to the shared cleanup.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo AbortReportLoading
        End If
        ' Set before any work, so the next call with the refresh box ticked will skip the rebuild
        ' above.
        ReportReload = True
        LableHading.Text = "GST Tax Calculation"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        table_view_body_sub_total(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Tax Calculation ", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Taxable Amount ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
        ' Only the fifth column's caption changes; its values still come from the sgst sums either
        ' way.
        If Comp_UTState = True Then
            MastList.Columns.Add("UTSGST ", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("SGST ", 150, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' ReportFilters(0) and (1) must hold the start and end dates, since both are passed to
        ' CDate here and again in each query.
        If Comp_CompanyDateType = g_apr_mar Then
            Lbl_Header5.Text = "Date From : " & getdates(CDate(ReportFilters(0))) & " To : " & getdates(CDate(ReportFilters(1))) & "V;"
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & "V;"
        End If
        Dim Str(10) As String
        getreportbreadhcrumb("GSTTaxCal", MastList)
        Dim liv As ListViewItem
        Dim OpenIGSTAmt, OpenCGSTAmt, OpenSGSTAmt, OpenTaxAbleAmt As Double
        Dim ClIGSTAmt, ClCGSTAmt, ClSGSTAmt, ClTaxAbleAmt As Double
        Dim OpclIGSTAmt, OpclCGSTAmt, OpclSGSTAmt, OpclTaxAbleAmt As Double

        OpenIGSTAmt = 0 : OpenCGSTAmt = 0 : OpenSGSTAmt = 0 : OpenTaxAbleAmt = 0
        ClIGSTAmt = 0 : ClCGSTAmt = 0 : ClSGSTAmt = 0 : ClTaxAbleAmt = 0
        OpclIGSTAmt = 0 : OpclCGSTAmt = 0 : OpclSGSTAmt = 0 : OpclTaxAbleAmt = 0
        Dim rsOpening As ADODB.Recordset

        Dim textqry As String

        rsOpening = CType(New ADODB.Recordset, ADODB.Recordset)
        ' The three opening queries differ only in the v25 value (0, 1, 2), which picks whether
        ' the sum lands in the IGST, CGST or SGST opening figure. An empty or all-null sum leaves
        ' that figure at 0.
        textqry = "select sum(v1) as igstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0 and m.v6=1"
        rsOpening = QueryExecutor.RunSqlQueryReturn(textqry, 1)
        If rsOpening.RecordCount > 0 Then
            If Not IsDBNull(rsOpening.Fields("igstopnamt").Value) Then
                OpclIGSTAmt = CDbl(rsOpening.Fields("igstopnamt").Value)
            End If
        End If
        Dim rsOpeningC As ADODB.Recordset
        rsOpeningC = CType(New ADODB.Recordset, ADODB.Recordset)
        textqry = "select sum(v1) as cgstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1 and m.v6=1"
        rsOpeningC = QueryExecutor.RunSqlQueryReturn(textqry, 1)
        If rsOpeningC.RecordCount > 0 Then
            If Not IsDBNull(rsOpeningC.Fields("cgstopnamt").Value) Then
                OpclCGSTAmt = CDbl(rsOpeningC.Fields("cgstopnamt").Value)
            End If
        End If

        Dim rsOpeningS As ADODB.Recordset
        rsOpeningS = CType(New ADODB.Recordset, ADODB.Recordset)
        textqry = "select sum(v1) as sgstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2 and m.v6=1"
        rsOpeningS = QueryExecutor.RunSqlQueryReturn(textqry, 1)
        If rsOpeningS.RecordCount > 0 Then
            If Not IsDBNull(rsOpeningS.Fields("sgstopnamt").Value) Then
                OpclSGSTAmt = CDbl(rsOpeningS.Fields("sgstopnamt").Value)
            End If
        End If

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(0) = "Opening Balance"
        ' The taxable column of the opening row uses OpenTaxAbleAmt, which nothing in this method
        ' assigns after the zeroing above, so it prints as 0.00.
        Str(1) = FormatAmount(OpenTaxAbleAmt, 2)
        Str(2) = FormatAmount(OpclIGSTAmt, 2)
        Str(3) = FormatAmount(OpclCGSTAmt, 2)
        Str(4) = FormatAmount(OpclSGSTAmt, 2)
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)

        Dim IGSTAmt, CGSTAmt, SGSTAmt, TaxAbleAmt As Double
        IGSTAmt = 0 : CGSTAmt = 0 : SGSTAmt = 0 : TaxAbleAmt = 0

        Dim qry As String
        Dim rs As ADODB.Recordset

        ' Both date bounds are inclusive. Being one SUM with no GROUP BY, the query yields a
        ' single row, so the loop below runs once and the progress bar goes straight to 100.
        qry = "select sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,sum(taxAmt) as taxAbleamt from gstsummary where vchtype in (2) "
        qry = qry & " and dated >= " & FormatDateTime(CDate(ReportFilters.Item(0)), 0, False)
        qry = qry & " and dated <= " & FormatDateTime(CDate(ReportFilters.Item(1)), 0, False)
        qry = qry & ""
        rs = CType(New ADODB.Recordset, ADODB.Recordset)
        rs = QueryExecutor.RunSqlQueryReturn(qry, 1)
        ProgRow = 1
        While rs.EOF = False
            ' reportAbort is shared state; if it is already True on entry, the loop exits at once
            ' and the Input GST row is never added.
            If reportAbort = True Then GoTo AbortReportLoading
            PrgressBar.Value = CInt((ProgRow / rs.RecordCount) * 100)
            ProgRow = ProgRow + 1
            ' Each null sum leaves its amount at 0, so a period with no matching vouchers still
            ' prints a row of zeros.
            If Not IsDBNull(rs.Fields("igst").Value) Then
                IGSTAmt = CDbl(rs.Fields("igst").Value)
            End If
            If Not IsDBNull(rs.Fields("cgst").Value) Then
                CGSTAmt = CDbl(rs.Fields("cgst").Value)
            End If
            If Not IsDBNull(rs.Fields("sgst").Value) Then
                SGSTAmt = CDbl(rs.Fields("sgst").Value)
            End If
            If Not IsDBNull(rs.Fields("taxAbleamt").Value) Then
                TaxAbleAmt = CDbl(rs.Fields("taxAbleamt").Value)
            End If
            rs.MoveNext()
        End While

        ' Blank rows only space out the report; they carry no Tag.
        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(0) = "Input GST"
        Str(1) = FormatAmount(TaxAbleAmt, 2)
        Str(2) = FormatAmount(IGSTAmt, 2)
        Str(3) = FormatAmount(CGSTAmt, 2)
        Str(4) = FormatAmount(SGSTAmt, 2)
        liv = New ListViewItem(Str)
        ' The Tag packs a key, the two date filters and a trailing V; with semicolons between
        ' them. The Output GST row uses the same layout with its own key.
        liv.Tag = "InputGSTSummary" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";V;"
        MastList.Items.Add(liv)

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)

        Dim OutputIGSTAmt, OutputCGSTAmt, OutputSGSTAmt, OutputTaxAbleAmt As Double
        OutputIGSTAmt = 0 : OutputCGSTAmt = 0 : OutputSGSTAmt = 0 : OutputTaxAbleAmt = 0

        Dim qry1 As String
        Dim rs1 As ADODB.Recordset

        ' Same single-row sum as the input query, but over vchtype 9, 3 and 14.
        qry1 = "select sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,sum(taxAmt) as taxAbleamt from gstsummary where vchtype in (9,3,14) "
        qry1 = qry1 & " and dated >= " & FormatDateTime(CDate(ReportFilters.Item(0)), 0, False)
        qry1 = qry1 & " and dated <= " & FormatDateTime(CDate(ReportFilters.Item(1)), 0, False)
        qry1 = qry1 & ""
        rs1 = CType(New ADODB.Recordset, ADODB.Recordset)
        rs1 = QueryExecutor.RunSqlQueryReturn(qry1, 1)
        ProgRow = 1
        While rs1.EOF = False
            If reportAbort = True Then GoTo AbortReportLoading
            PrgressBar.Value = CInt((ProgRow / rs1.RecordCount) * 100)
            ProgRow = ProgRow + 1
            If Not IsDBNull(rs1.Fields("igst").Value) Then
                ' Output sums are taken as magnitudes: a negative total such as -2000 is flipped
                ' to 2000, so the subtraction below always reduces the balance.
                If rs1.Fields("igst").Value > 0 Then
                    OutputIGSTAmt = CDbl(rs1.Fields("igst").Value)
                Else
                    OutputIGSTAmt = (rs1.Fields("igst").Value) * -1
                End If
            End If
            If Not IsDBNull(rs1.Fields("cgst").Value) Then
                If rs1.Fields("cgst").Value > 0 Then
                    OutputCGSTAmt = CDbl(rs1.Fields("cgst").Value)
                Else
                    OutputCGSTAmt = (rs1.Fields("cgst").Value) * -1
                End If
            End If
            If Not IsDBNull(rs1.Fields("sgst").Value) Then
                If rs1.Fields("sgst").Value > 0 Then
                    OutputSGSTAmt = CDbl(rs1.Fields("sgst").Value)
                Else
                    OutputSGSTAmt = (rs1.Fields("sgst").Value) * -1
                End If

            End If
            If Not IsDBNull(rs1.Fields("taxAbleamt").Value) Then
                If rs1.Fields("taxAbleamt").Value > 0 Then
                    OutputTaxAbleAmt = CDbl(rs1.Fields("taxAbleamt").Value)
                Else
                    OutputTaxAbleAmt = (rs1.Fields("taxAbleamt").Value) * -1
                End If
            End If
            rs1.MoveNext()
        End While

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(0) = "Output GST"
        Str(1) = FormatAmount(OutputTaxAbleAmt, 2)
        Str(2) = FormatAmount(OutputIGSTAmt, 2)
        Str(3) = FormatAmount(OutputCGSTAmt, 2)
        Str(4) = FormatAmount(OutputSGSTAmt, 2)
        liv = New ListViewItem(Str)
        liv.Tag = "OutputGSTSummary" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";V;"
        MastList.Items.Add(liv)

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""


        ' Heading row with no amounts; the tax columns stay empty.
        Str(0) = "Regular Tax Adjustment ( As Feeded )"
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)

        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)


        Dim IGSTTotAmt, CGSTTotAmt, SGSTTotAmt, TAXTotAbleAmt As Double
        IGSTTotAmt = 0 : CGSTTotAmt = 0 : SGSTTotAmt = 0 : TAXTotAbleAmt = 0


        ' Net balance per column is opening plus input minus output. For IGST with opening 200,
        ' input 500 and output 2000, that gives 200 + 500 - 2000 = -1300.
        TAXTotAbleAmt = OpenTaxAbleAmt + TaxAbleAmt - OutputTaxAbleAmt

        IGSTTotAmt = OpclIGSTAmt + IGSTAmt - OutputIGSTAmt

        CGSTTotAmt = OpclCGSTAmt + CGSTAmt - OutputCGSTAmt


        SGSTTotAmt = OpclSGSTAmt + SGSTAmt - OutputSGSTAmt


        Str(0) = ""
        Str(1) = ""
        Str(2) = ""
        Str(3) = ""
        Str(4) = ""
        Str(0) = "GST Payable"
        ' The sign is reversed, so a payable prints as a positive amount and a carried-forward
        ' credit prints as a negative one. In the example above, -1300 prints as 1300.00.
        Str(1) = FormatAmount(TAXTotAbleAmt * -1, 2)
        Str(2) = FormatAmount(IGSTTotAmt * -1, 2)
        Str(3) = FormatAmount(CGSTTotAmt * -1, 2)
        Str(4) = FormatAmount(SGSTTotAmt * -1, 2)


        liv = New ListViewItem(Str)
        MastList.Items.Add(liv)


' Reached on normal completion as well as on either abort jump. Both flags end True and the
' progress bar is hidden whichever path led here.
AbortReportLoading:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
