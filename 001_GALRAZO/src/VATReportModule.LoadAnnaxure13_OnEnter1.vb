' Builds the "Annaxure-13 Party Details" voucher list in a ListView for one party ledger over a
' date range. It reads the party name, the from and to dates and the annexure kind from
' ReportFilters. ADODB queries supply the opening balance, the vouchers and the closing movement.
' Header and footer labels are filled, and one row is appended per kept voucher while running
' column totals build up in Throw_Total_Footer. A full build sets the ByRef ReportReload flag, so
' a later call with RefreshReport checked skips the rebuild.
Imports ADODB
Imports System.Math
Imports System.Data.SQLite
Partial Public Class VATReportModule

    ''' <summary>
    ''' Callers pass ReportFilters with the party name at index 0, from and to dates at 1 and 2, and
    ''' the annexure kind text at 3. Throw_Total_Footer needs at least seven slots, because indexes
    ''' 4 to 6 receive running totals. It is handed to ClearReportHeader before any total is added.
    ''' </summary>
    Sub LoadAnnaxure13_OnEnter1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportCounter As Long
        ' When the refresh box is checked and an earlier call already left ReportReload True,
        ' nothing is rebuilt. The global flags are set, the progress bar is hidden and DoEvents
        ' lets the UI repaint before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before any query, so the caller's flag, passed ByRef, records that this report has
        ' been built.
        ReportReload = True
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ClearReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        LableHading.Text = " " & "Annaxure-13 Party Details"
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 120, HorizontalAlignment.Center)
        MastList.Columns.Add("Particulars", 120, HorizontalAlignment.Center)
        MastList.Columns.Add("Bill Amt", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Amt", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Amt", 100, HorizontalAlignment.Right)

        Dim ColList As ListViewItem
        Dim qr As String = ""
        Dim creditorFilter As Boolean = False
        Dim debitorFilter As Boolean = False

        If ReportFilters(3) = "Debitor Annaxure" Then
            debitorFilter = True
        Else
            If ReportFilters(3) = "Creditor Annaxure" Then
                creditorFilter = True
            Else
                debitorFilter = False
                creditorFilter = True
            End If
        End If


        ' The opening balance adds the party's master1 v12 to every tran2 v8 posted to the party
        ' before the from date. The party code is looked up from the name and joined into the SQL
        ' text, as in each query below.
        qr = "select sum(v12) as op from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " union all select v8 from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " "


        qr = qr & " and dated < " & TDate2DateField(CDate(ReportFilters(1)), 0, False)

        qr = qr & "   ) as v"

        Dim rs_op As New ADODB.Recordset
        rs_op = QueryExecutor.RunSqlQueryReturn(qr, 1)

        ' The outer select turns the dracc and cracc codes chosen in the inner select into ledger
        ' names, giving dracc1 and cracc1.
        qr = "select *,(select name from master1 where code=dracc ) as dracc1 ,(select name from master1 where code=cracc ) as cracc1"
        qr = qr & " from (select dated,vchno,T1,vchcode,vchtype,SeriesCode,v1,(select name from master1 where code=tran1.v1) as pname,amount as v8,"
        ' taxamt1 is the voucher's GST summary total, IGST plus CGST plus SGST, matched on both
        ' voucher code and type.
        qr = qr & " (select   sum(IGSTAmt) + sum(cGSTAmt)+ sum(sGSTAmt)  from GSTSummary where VchCode = tran1.vchcode and VchType = tran1.VchType) as taxamt1,"

        ' itmamt sums v151 over trantype 1 lines of the same voucher whose v80 is this party.
        qr = qr & " (select sum(v151) from tran2 as t2 where t2.trantype=1 and t2.v80 = tran1.v1 and t2.vchcode = tran1.vchcode  )as itmamt"


        ' dracc and cracc are the first other ledger on the voucher by srno with a positive or a
        ' negative v8, skipping the party itself.
        qr = qr & " ,(select top 1 t2.mastercode1 from tran2 as t2 where t2.trantype=0 and  t2.vchcode=tran1.vchcode and t2.mastercode1<>" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and t2.v8>0 order by srno ) as dracc"
        qr = qr & " ,(select top 1 t2.mastercode1 from tran2 as t2 where t2.trantype=0 and t2.vchcode=tran1.vchcode and t2.mastercode1<>" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and t2.v8<0 order by srno ) as cracc"
        qr = qr & " from tran1 where v1 =" & MasterData.MasterName2Code(ReportFilters(0), 2)

        qr = qr & "  and  dated >= " & TDate2DateField(ReportFilters(1), 0, False)
        qr = qr & " and dated <=  " & TDate2DateField(ReportFilters(2), 0, False)
        qr = qr & " ) as v order by dated,Vchtype,vchno,vchcode"



        Dim rs_tran As New ADODB.Recordset
        rs_tran = QueryExecutor.RunSqlQueryReturn(qr, 1)

        Dim rptArray(10) As String
        Dim DrAmt As Double = 0, CrAmt As Double = 0
        Dim BalAmt As Double = 0
        Dim OPBal As Double = 0

        Dim rsTmp As New ADODB.Recordset
        Dim taxamtT As Double = 0
        Dim taxamt1 As Double = 0 'from tran2 of ledger
        Dim ItmAmt As Double = 0


        ' A NULL sum, as when no rows match, leaves the opening balance at zero.
        If IsDBNull(rs_op.Fields("op").Value) = False Then OPBal = rs_op.Fields("op").Value
        Dim m As Integer = 0

        If AppGlobals.Comp_CompanyDateType = RomanDateType And Not AppGlobals.DateSettingRomanout Then
            Lbl_Header2.Text = "From : " & TDate2Date(ReportFilters(1)) & " To " & TDate2Date(ReportFilters(2))
        Else
            Lbl_Header2.Text = "From : " & Format(ReportFilters(1), "dd-MM-yyyy") & " To " & Format(ReportFilters(2), "dd-MM-yyyy")
        End If

        ' A negative balance is shown negated with Dr, and zero or positive is shown with Cr. For
        ' example, -1200 prints as 1200 Dr.
        If OPBal < 0 Then
            Lbl_Header3.Text = " Opening Bal : " & FormatAmount(OPBal * (-1), 2) & " Dr"
        Else
            Lbl_Header3.Text = " Opening Bal : " & FormatAmount(OPBal, 2) & " Cr"
        End If

        ' The closing balance adds the party's trantype 0 v8 movement inside the date range to the
        ' opening figure, so OPBal becomes the closing result.
        qr = " select sum(v8) as cl from tran2 where trantype=0 and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2) & "  "
        qr = qr & "   and  dated >= " & TDate2DateField(ReportFilters(1), 0, False) & " and dated <=  " & TDate2DateField(ReportFilters(2), 0, False) & " "

        rs_op.Close()
        rs_op = QueryExecutor.RunSqlQueryReturn(qr, 1)
        If IsDBNull(rs_op.Fields("cl").Value) = False Then OPBal = OPBal + rs_op.Fields("cl").Value
        If OPBal < 0 Then
            Lbl_Footer2.Text = " Closing Bal : " & FormatAmount(OPBal * (-1), 2) & " Dr"
        Else
            Lbl_Footer2.Text = " Closing Bal : " & FormatAmount(OPBal, 2) & " Cr"
        End If

        Lbl_Header4.Text = ReportFilters(0)

        ReportCounter = 1


        ' Each pass resets the row buffer and the per-row amounts, so values from a previous
        ' voucher cannot carry into the next row.
        While rs_tran.EOF = False

            rptArray(0) = ""
            rptArray(1) = ""
            rptArray(2) = ""
            rptArray(3) = ""
            rptArray(4) = ""
            rptArray(5) = ""
            rptArray(6) = ""
            rptArray(7) = ""
            BalAmt = 0
            taxamt1 = 0
            m = 0
            ItmAmt = 0

            If rs_tran.EOF Then Exit While
            If IsDBNull(rs_tran.Fields("v8").Value) = False Then
                BalAmt = rs_tran.Fields("v8").Value
            End If

            ' Filter by VchType: "Creditor Annaxure" keeps 2 and 10, "Debitor Annaxure" keeps 9
            ' and 3, and any other text keeps all four. A rejected voucher advances the cursor and
            ' jumps to label 1, so the While condition is checked again.
            If ReportFilters(3) = "Creditor Annaxure" Then
                'Sales Types
                If Not (rs_tran.Fields("VchType").Value = 2 Or rs_tran.Fields("VchType").Value = 10) Then rs_tran.MoveNext() : GoTo 1
            Else
                If ReportFilters(3) = "Debitor Annaxure" Then
                    'Purchase Types
                    If Not (rs_tran.Fields("VchType").Value = 9 Or rs_tran.Fields("VchType").Value = 3) Then rs_tran.MoveNext() : GoTo 1
                Else
                    If rs_tran.Fields("VchType").Value = 2 Or rs_tran.Fields("VchType").Value = 9 Or rs_tran.Fields("VchType").Value = 3 Or rs_tran.Fields("VchType").Value = 10 Then
                        'Vat Sale Purch Creditor Debitor Filter
                    Else
                        rs_tran.MoveNext() : GoTo 1
                    End If
                End If

            End If

            If IsDBNull(rs_tran.Fields("taxamt1").Value) = False Then taxamt1 = rs_tran.Fields("taxamt1").Value
            ' For VchType 10 the item total is negated before the sign rule below is applied.
            If IsDBNull(rs_tran.Fields("itmamt").Value) = False Then
                If rs_tran.Fields("VchType").Value = 10 Then
                    ItmAmt = rs_tran.Fields("itmamt").Value * (-1)
                Else
                    ItmAmt = rs_tran.Fields("itmamt").Value
                End If
            End If
            m = 0
            ' m tracks the target column. It is bumped after the Particulars slot even when the
            ' name is NULL, so amounts always land in columns 4 to 6.
            rptArray(m) = Format(rs_tran.Fields("dated").Value, "dd-MM-yyyy") : m = m + 1
            rptArray(m) = MasterData.Vchtype2ShortName(rs_tran.Fields("VchType").Value) : m = m + 1
            rptArray(m) = Trim(rs_tran.Fields("vchNo").Value) : m = m + 1


            ' VchType 9 and 10 show the debit-side ledger name, and all other kept types show the
            ' credit-side one.
            If rs_tran.Fields("VchType").Value = 10 Or rs_tran.Fields("VchType").Value = 9 Then
                If IsDBNull(rs_tran.Fields("dracc1").Value) = False Then rptArray(m) = Trim(rs_tran.Fields("dracc1").Value)
            Else
                If IsDBNull(rs_tran.Fields("cracc1").Value) = False Then rptArray(m) = Trim(rs_tran.Fields("cracc1").Value)
            End If

            m = m + 1


            ' This sign rule is shared by the three amount columns. For VchType 3 and 10 the shown
            ' value is minus its absolute value; otherwise it is the absolute value. For example,
            ' a v8 of 500 on type 3 shows -500.00, while -500 on type 2 shows 500.00.
            If rs_tran.Fields("VchType").Value = 3 Or rs_tran.Fields("VchType").Value = 10 Then
                If (BalAmt < 0) Then
                    rptArray(m) = FormatAmount(BalAmt, 2)

                    ' A blank footer slot is seeded with 0 so CDbl can parse it. The total is
                    ' stored back as formatted text and parsed again on the next row.
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (BalAmt), 2)
                    m = m + 1

                Else
                    rptArray(m) = FormatAmount((BalAmt * (-1)), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((BalAmt * (-1))), 2)
                    m = m + 1

                End If

            Else
                If (BalAmt < 0) Then
                    rptArray(m) = FormatAmount(BalAmt * (-1), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((BalAmt * (-1))), 2)
                    m = m + 1

                Else
                    rptArray(m) = FormatAmount(BalAmt, 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (BalAmt), 2)
                    m = m + 1
                End If
            End If

            ' The same sign rule puts the item amount into the Taxable Amt column.
            If rs_tran.Fields("VchType").Value = 3 Or rs_tran.Fields("VchType").Value = 10 Then
                If (ItmAmt < 0) Then
                    rptArray(m) = FormatAmount(ItmAmt, 2)


                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (ItmAmt), 2)
                    m = m + 1
                Else
                    rptArray(m) = FormatAmount((ItmAmt * (-1)), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((ItmAmt * (-1))), 2)
                    m = m + 1
                End If
            Else
                If (ItmAmt < 0) Then
                    rptArray(m) = FormatAmount(ItmAmt * (-1), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((ItmAmt * (-1))), 2)
                    m = m + 1
                Else
                    rptArray(m) = FormatAmount(ItmAmt, 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (ItmAmt), 2)
                    m = m + 1
                End If

            End If

            ' The same rule puts the GST amount into the Tax Amt column. If the GST summary has no
            ' rows, taxamt1 stays 0.
            If rs_tran.Fields("VchType").Value = 3 Or rs_tran.Fields("VchType").Value = 10 Then
                If (taxamt1 < 0) Then
                    rptArray(m) = FormatAmount(taxamt1, 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (taxamt1), 2)
                    m = m + 1
                Else
                    rptArray(m) = FormatAmount((taxamt1 * (-1)), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((taxamt1 * (-1))), 2)
                    m = m + 1
                End If
            Else
                If (taxamt1 < 0) Then
                    rptArray(m) = FormatAmount(taxamt1 * (-1), 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + ((taxamt1 * (-1))), 2)
                    m = m + 1
                Else
                    rptArray(m) = FormatAmount(taxamt1, 2)

                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = 0
                    End If
                    Throw_Total_Footer(m) = FormatAmount(CDbl(Throw_Total_Footer(m)) + (taxamt1), 2)
                    m = m + 1
                End If

            End If
            Dim mlst As ListViewItem
            ' The row is built from the whole buffer. The Tag joins vchcode, vchtype and
            ' seriescode with semicolons, including a trailing one, so the voucher can be
            ' identified from the row.
            mlst = New ListViewItem(rptArray)
            mlst.Tag = rs_tran.Fields("Vchcode").Value & ";" & rs_tran.Fields("Vchtype").Value & ";" & rs_tran.Fields("seriescode").Value & ";"
            MastList.Items.Add(mlst)
            rs_tran.MoveNext()
1:
        End While

0:
        ' Both recordsets are closed once the cursor reaches EOF.
        rs_tran.Close()
        rs_op.Close()


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Grid settings are applied after all rows are added, passing this report's key.
        SetGridHeaderSettings("Annaxure13_OnEnter1", MastList)
        ' reportAbort is set True here as well as on the early exit, and the progress bar is
        ' hidden in both paths.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
