' Builds a ListView report of accounting voucher rows (tran2, trantype 0) whose summed v6 and v7
' differ, that lack an account, or that are dated 1-Apr-1900, within the date range given in
' ReportFilters. One long routine reads the rows in date and voucher order and skips balanced
' vouchers. It writes a red line for each listed row, with date, series and number only on the
' first row of each voucher. Detail lines for a voucher (narration, items, bill references,
' optional fields) are written only when the next voucher begins, so a final pass after the loop
' repeats those blocks for the last voucher. Running debit-side and credit-side totals are kept as
' text in the caller's footer array.
Imports VB6 = Microsoft.VisualBasic

Public Class MisRepModule

#Region "Report helpers"
    ' What the mismatch report calls around its rows, handing on to the helpers in AppGlobals and
    ' SqlFormatter.
    Private Sub BlankLabelCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Column layout is looked up by report name, and the mismatch report passes "MismatchAccVch".
    ''' </summary>
    Private Sub SetColumnFormofListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Gives the company-style date text that is used when ReportOptions selects DateFormatTag.
    ''' </summary>
    Private Function StartDatePicker(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
#End Region

    ''' <summary>
    ''' ReportFilters items 0 and 1 are the from and to dates. Item 2 is a master1 column that is
    ''' spliced into the SQL as the account text. Items 3 to 6 are "Y" flags for narration, optional
    ''' fields, item lines and bill references. Only indices 4 and 5 of Throw_Total_Footer receive
    ''' totals.
    ''' </summary>
    Public Sub Load_MisMatchAccVch_FullVoucher(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef _
   MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
   ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef _
   Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' Becomes True once a voucher block has been opened, and every detail block for the
        ' previous voucher waits for it.
        Dim HasPrevVoucher As Boolean
        ' Holds the cell texts of the next ListView row. It is cleared before each row because
        ' every ListViewItem is built from it.
        Dim Section_Info() As String
        ' Stays True until a row is listed, and at the end decides whether the no-data message
        ' appears.
        Dim IsDateHeader As Boolean
        Dim Billrs As ADODB.Recordset
        Dim Itemrs As ADODB.Recordset
        Dim tmplist As ListViewItem
        Dim vchcode As Long

        Dim Cntrlrs As ADODB.Recordset
        Dim vchnarrrs As ADODB.Recordset
        Dim Amount As Object
        Dim TmpVchno As String
        Dim SqlStr As String
        Dim tmpSeriesCode As Integer
        Dim tmpVchType As Integer
        ' The string literal is converted to Double. The variable holds the vchcode of the last
        ' listed row, so any vchcode different from the starting literal opens a new voucher
        ' block.
        Dim moneyValue As Double = "99999999999.99"

        SetColumnFormofListview("MismatchAccVch", MastList)

        ' ReDim with 6 gives indices 0 to 6, which is seven columns.
        ReDim Section_Info(6)

        IsDateHeader = True


        ' The footer array is passed along with the labels, before any totals are added to it.
        Call BlankLabelCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, _
                                        Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both dates are shown either in the company style or as dd-MM-yyyy, matching the date
        ' column below.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header2.Text = "From : " & StartDatePicker(CDate(ReportFilters(0))) & " To : " & StartDatePicker(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' val6 and val7 are correlated sums over every trantype 0 row of the same voucher and
        ' date, so every row of that voucher carries the same pair.
        SqlStr = " select dated,vchcode,vchno,srno,v8 as val,"
        SqlStr = SqlStr & "(select sum(t.v6) from tran2 as t where t.vchcode=tran2.vchcode and t.trantype=0 and t.dated = tran2.dated ) as val6,"
        SqlStr = SqlStr & "(select sum(t.v7) from tran2 as t where t.vchcode=tran2.vchcode and t.trantype=0 and t.dated = tran2.dated ) as val7,"
        ' ReportFilters(2) becomes the selected column name, so the Account text depends on the
        ' caller's choice.
        SqlStr = SqlStr & "(select " & ReportFilters(2) & " from master1 where code=tran2.mastercode1) as Account,seriescode ,vchtype "

        SqlStr = SqlStr & " from tran2  where trantype=0 "
        SqlStr = SqlStr & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(0)), 0, False)
        SqlStr = SqlStr & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False)

        ' The second branch adds the rows dated 1-Apr-1900 whatever the range, and the check below
        ' lists those rows unconditionally.
        SqlStr = SqlStr & " UNION ALL "
        SqlStr = SqlStr & " select dated,vchcode,vchno,srno,v8 as val,"
        SqlStr = SqlStr & "(select sum(t.v6) from tran2 as t where t.vchcode=tran2.vchcode and t.trantype=0 and t.dated = tran2.dated ) as val6,"
        SqlStr = SqlStr & "(select sum(t.v7) from tran2 as t where t.vchcode=tran2.vchcode and t.trantype=0 and t.dated = tran2.dated ) as val7,"
        SqlStr = SqlStr & "(select " & ReportFilters(2) & " from master1 where code=tran2.mastercode1) as Account,seriescode ,vchtype "

        SqlStr = SqlStr & " from tran2  where trantype=0 "
        SqlStr = SqlStr & " and dated =  " & FormatDateLiteral(CDate("01-Apr-1900"), 0, False)
        ' The ORDER BY covers both branches. It keeps the rows of one voucher adjacent and in srno
        ' order, which both the step-back and the block detection rely on. The 1900 rows sort
        ' ahead of later dates.
        SqlStr = SqlStr & "   order by dated,vchno,vchcode,srno "

        ' Changes only during the step-back below. A row whose vchcode equals it is listed without
        ' being checked again.
        vchcode = -99999
        Billrs = New ADODB.Recordset
        Billrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        TmpVchno = ""
        ' These placeholders are overwritten before the final pass reads them. That pass needs
        ' HasPrevVoucher True, and HasPrevVoucher is set in the same branch that assigns them.
        tmpSeriesCode = 9999999
        tmpVchType = 9999999



        ' Counts the rows visited for the progress bar. The step-back lowers it, so rows that are
        ' read again are not counted twice.
        ProgressCounter = 1
        While Billrs.EOF = False

            If ReportOptions.reportAbort = True Then GoTo EndOfReport 'if Esc press


            ' For example, the 50th of 200 rows sets the bar to 25.
            PrgressBar.Value = (ProgressCounter / Billrs.RecordCount) * 100

            ProgressCounter = ProgressCounter + 1
            Section_Info(0) = ""
            Section_Info(1) = ""
            Section_Info(2) = ""
            Section_Info(3) = ""
            Section_Info(4) = ""
            Section_Info(5) = ""
            Section_Info(6) = ""
            ' The check runs only when the row's vchcode differs from vchcode. Inside a voucher
            ' reached through the step-back, the rows pass straight to listing.
            If Billrs.Fields("vchcode").Value <> vchcode Then

                ' For example, val6 1200 and val7 1150 give 50, so every row of that voucher is
                ' listed. Equal sums send the row to EndofTheLoop unless its account is null or it
                ' is a 1900 row.
                If CDbl(FormatAmount(CDbl(Billrs.Fields("val6").Value) - CDbl(Billrs.Fields("val7").Value), 2)) <> 0 Or IsDBNull(Billrs.Fields("Account").Value) = True Or Format(CDate(Billrs.Fields("dated").Value), "dd-MMM-yyyy") = Format(CDate("1/4/1900"), "dd-MMM-yyyy") Then
                    ' A row with no account, outside the 1-Apr-1900 rows, makes the loop step back
                    ' to srno 1 of that voucher, whose earlier rows were skipped as balanced. It
                    ' records the voucher in vchcode, so all its rows are listed on the way forward.
                    If IsDBNull(Billrs.Fields("Account").Value) = True AndAlso Format(CDate(Billrs.Fields("dated").Value), "dd-MMM-yyyy") <> Format(CDate("1/4/1900"), "dd-MMM-yyyy") Then

                        ' Trace: voucher 42 has rows with srno 1, 2 and 3, and it balances, so
                        ' rows 1 and 2 were skipped. Row 3 has a null account, so vchcode becomes
                        ' 42. Since srno 3 is not 1, the cursor moves back to 2 and then to 1,
                        ' lowering the counter twice. Row 1 is then listed, and rows 2 and 3
                        ' follow unchecked.
                        If Billrs.Fields("vchcode").Value <> vchcode Then
                            vchcode = Billrs.Fields("vchcode").Value
                            GoTo recordCorrect
RePeatVerifyRec:
                            Billrs.MovePrevious()
                            vchcode = Billrs.Fields("vchcode").Value
                            ProgressCounter = ProgressCounter - 1
recordCorrect:
                            If Billrs.Fields("srno").Value <> 1 Then GoTo RePeatVerifyRec
                        End If

                    End If

                Else
                    ' Skipped rows add nothing and leave moneyValue, IsDateHeader and the totals
                    ' unchanged.
                    GoTo EndofTheLoop
                End If
            End If

            ' A new block starts when vchcode differs from the last listed row. Before its first
            ' row is written, the details of the previous voucher (moneyValue) are added, so they
            ' appear beneath that voucher.
            If moneyValue <> Billrs.Fields("vchcode").Value Then
                ' The new voucher's series and type are saved for the final pass after the loop.
                tmpSeriesCode = Billrs.Fields("seriescode").Value
                tmpVchType = Billrs.Fields("vchtype").Value

                If ReportFilters(3) = "Y" Then

                    If HasPrevVoucher = True Then
                        vchnarrrs = New ADODB.Recordset
                        ' Narration is read from tran1 for the previous voucher.
                        SqlStr = "select narration1 from tran1"
                        SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "
                        vchnarrrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                        While vchnarrrs.EOF = False
                            Section_Info(0) = ""
                            Section_Info(1) = ""
                            Section_Info(2) = ""
                            Section_Info(3) = ""
                            Section_Info(4) = ""
                            Section_Info(5) = ""
                            Section_Info(6) = ""

                            ' Empty narrations produce no line.
                            If Len(vchnarrrs.Fields("narration1").Value) <> 0 Then
                                Section_Info(3) = vchnarrrs.Fields("narration1").Value
                                tmplist = New ListViewItem(Section_Info)
                                tmplist.ForeColor = System.Drawing.Color.Blue
                                ' The tag is taken from the current Billrs row, which is the
                                ' voucher about to start. The final pass below builds its tags
                                ' from moneyValue instead.
                                tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("SeriesCode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
                                MastList.Items.Add(tmplist)
                            End If

                            vchnarrrs.MoveNext()
                        End While
                    End If
                End If

                If ReportFilters(5) = "Y" Then

                    If HasPrevVoucher = True Then
                        Itemrs = New ADODB.Recordset

                        ' Item rows of trantype 1 come before the trantype 2 rows, each group in
                        ' srno order.
                        SqlStr = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "
                        SqlStr = SqlStr & " where trantype in (1 , 2) and vchcode=" & moneyValue & "  "
                        SqlStr = SqlStr & " order by trantype,srno"

                        Itemrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        While Itemrs.EOF = False
                            Section_Info(0) = ""
                            Section_Info(1) = ""
                            Section_Info(2) = ""
                            Section_Info(3) = ""
                            Section_Info(4) = ""
                            Section_Info(5) = ""
                            Section_Info(6) = ""
                            ' Trantype 1 drops the quantity's sign. For example, v145 -4, v2 25
                            ' and v11 100 read as "name : 4 @ 25 = 100".
                            If Itemrs.Fields("trantype").Value = 1 Then
                                If Itemrs.Fields("v145").Value < 0 Then
                                    Section_Info(3) = Itemrs.Fields("ItemName").Value & " :       " & FormatAmount(Itemrs.Fields("v145").Value * (-1), 2) & "      @        " & FormatAmount(Itemrs.Fields("v2").Value, 2) & "        =    " & FormatAmount(Itemrs.Fields("v11").Value, 2)
                                Else
                                    Section_Info(3) = Itemrs.Fields("ItemName").Value & " :       " & FormatAmount(Itemrs.Fields("v145").Value, 2) & "      @        " & FormatAmount(Itemrs.Fields("v2").Value, 2) & "        =    " & FormatAmount(Itemrs.Fields("v11").Value, 2)
                                End If
                            Else
                                ' For trantype 2 with a nonzero v7: v1 0 and v2 -18 sum to -18,
                                ' which is not above 0, so the text shows 0 + (-18 × -1) = 18.
                                If Itemrs.Fields("trantype").Value = 2 Then
                                    If Itemrs.Fields("v7").Value = 0 Then
                                        Section_Info(3) = Itemrs.Fields("ItemName").Value & "  =  " & FormatAmount(Itemrs.Fields("v1").Value + Itemrs.Fields("v2").Value, 2)
                                    Else
                                        If Itemrs.Fields("v7").Value <> 0 Then
                                            If Itemrs.Fields("v1").Value + Itemrs.Fields("v2").Value > 0 Then
                                                Section_Info(3) = Itemrs.Fields("ItemName").Value & "       @   " & FormatAmount(Itemrs.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(Itemrs.Fields("v1").Value + Itemrs.Fields("v2").Value, 2)
                                            Else
                                                Section_Info(3) = Itemrs.Fields("ItemName").Value & "       @   " & FormatAmount(Itemrs.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(Itemrs.Fields("v1").Value + (Itemrs.Fields("v2").Value * (-1)), 2)
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                            tmplist = New ListViewItem(Section_Info)
                            tmplist.ForeColor = Color.Chocolate
                            tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("seriescode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
                            MastList.Items.Add(tmplist)

                            Itemrs.MoveNext()
                        End While
                    End If

                    If HasPrevVoucher = True Then
                        Itemrs = New ADODB.Recordset

                        ' Sums quantity per voucher and takes the amount from tran1. One row
                        ' results because of the group by vchcode.
                        SqlStr = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode) as amount from tran2 "
                        SqlStr = SqlStr & " where trantype = 1 and vchcode=" & moneyValue & "  "
                        SqlStr = SqlStr & " group by vchcode"
                        Itemrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        While Itemrs.EOF = False
                            Section_Info(0) = ""
                            Section_Info(1) = ""
                            Section_Info(2) = ""
                            Section_Info(3) = ""
                            Section_Info(4) = ""
                            Section_Info(5) = ""
                            Section_Info(6) = ""
                            ' The sign is removed, so a totalqty of -12 shows as 12.
                            If Itemrs.Fields("totalqty").Value > 0 Then
                                Section_Info(3) = "**** Total Qty = " & FormatQty(Itemrs.Fields("totalqty").Value, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(Itemrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                            Else
                                Section_Info(3) = "**** Total Qty = " & FormatQty(Itemrs.Fields("totalqty").Value * (-1), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(Itemrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                            End If


                            tmplist = New ListViewItem(Section_Info)
                            tmplist.ForeColor = Color.Chocolate
                            tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("seriescode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
                            MastList.Items.Add(tmplist)

                            Itemrs.MoveNext()
                        End While
                    End If
                End If


                If ReportFilters(6) = "Y" Then

                    If HasPrevVoucher = True Then
                        Cntrlrs = New ADODB.Recordset
                        ' Bill references for the previous voucher come from masteropening.
                        SqlStr = "select method,refno,amount,duedate,dc from masteropening "
                        SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "

                        Cntrlrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                        While Cntrlrs.EOF = False
                            Section_Info(0) = ""
                            Section_Info(1) = ""
                            Section_Info(2) = ""
                            Section_Info(3) = ""
                            Section_Info(4) = ""
                            Section_Info(5) = ""
                            Section_Info(6) = ""

                            Amount = 0
                            ' dc 1 shows the amount with Dr. and dc 2 shows the negated amount
                            ' with Cr. Any other dc leaves Amount at 0, so the text reads "Amt.
                            ' 0".
                            If Cntrlrs.Fields("dc").Value = 1 Then
                                Amount = FormatAmount(Cntrlrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            ElseIf Cntrlrs.Fields("dc").Value = 2 Then
                                Amount = FormatAmount(Cntrlrs.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            End If

                            Section_Info(3) = Cntrlrs.Fields("method").Value & " :" & Cntrlrs.Fields("refno").Value & "     Amt. " & Amount & "     Due Date : " & Cntrlrs.Fields("duedate").Value
                            tmplist = New ListViewItem(Section_Info)
                            tmplist.ForeColor = Color.CornflowerBlue
                            tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("seriescode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
                            MastList.Items.Add(tmplist)
                            Cntrlrs.MoveNext()
                        End While
                    End If
                End If


                If ReportFilters(4) = "Y" Then

                    If HasPrevVoucher = True Then
                        Cntrlrs = New ADODB.Recordset
                        SqlStr = "select srno,caption  from  masteroptional"
                        ' The series code is taken from the current Billrs row.
                        SqlStr = SqlStr & " where  mastercode=" & Billrs.Fields("seriescode").Value & "  "
                        Cntrlrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                        Dim opt As String

                        opt = "aaaaaaaaaa"
                        While Cntrlrs.EOF = False
                            Section_Info(0) = ""
                            Section_Info(1) = ""
                            Section_Info(2) = ""
                            Section_Info(3) = ""
                            Section_Info(4) = ""
                            Section_Info(5) = ""
                            Section_Info(6) = ""
                            ' Builds the column name from srno, so srno 3 reads column op3 of
                            ' vchotherinfo.
                            opt = "op" & Cntrlrs.Fields("srno").Value
                            vchnarrrs = New ADODB.Recordset
                            SqlStr = "select " & opt & " as opt from  vchotherinfo"
                            SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "
                            vchnarrrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                            While vchnarrrs.EOF = False

                                ' Writes one line per vchotherinfo row of the voucher, each
                                ' labelled with the caption from masteroptional.
                                Section_Info(3) = Cntrlrs.Fields("caption").Value & " : " & vchnarrrs.Fields("opt").Value

                                tmplist = New ListViewItem(Section_Info)
                                tmplist.ForeColor = Color.Brown
                                tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("seriescode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
                                MastList.Items.Add(tmplist)

                                vchnarrrs.MoveNext()
                            End While
                            Cntrlrs.MoveNext()
                        End While
                    End If
                End If
                ' From here on, the next voucher change writes detail blocks for this voucher.
                HasPrevVoucher = True

                ' When the company style is used, 1900 rows still show as dd-MM-yyyy.
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    If Format(CDate(Billrs.Fields("dated").Value), "dd-MMM-yyyy") = Format(CDate("1/4/1900"), "dd-MMM-yyyy") Then

                        Section_Info(0) = VB6.Format((Billrs.Fields("dated").Value), "dd-MM-yyyy")
                    Else
                        Section_Info(0) = StartDatePicker(CDate(Billrs.Fields("dated").Value))
                    End If
                Else
                    Section_Info(0) = VB6.Format((Billrs.Fields("dated").Value), "dd-MM-yyyy")
                End If


                ' The series code is shown by its alias, and the voucher number is trimmed.
                Section_Info(1) = MasterData.MasterCode2Alias(Billrs.Fields("seriescode").Value)
                Section_Info(2) = Trim(Billrs.Fields("vchno").Value)
            Else
                ' Continuation rows of the same voucher leave the date, series and number cells
                ' blank.
                Section_Info(0) = ""
                Section_Info(1) = ""
                Section_Info(2) = ""

            End If


            ' Marks this voucher as the last one listed, for block detection and for the final
            ' pass.
            moneyValue = Billrs.Fields("vchcode").Value
            tmpSeriesCode = Billrs.Fields("seriescode").Value

            ' A null account shows as a single space.
            If IsDBNull(Billrs.Fields("account").Value) = True Then
                Section_Info(3) = " "
            Else
                Section_Info(3) = Billrs.Fields("account").Value
            End If

            ' Values of 0 or less go to column 4 with the sign flipped, and positive values go to
            ' column 5. For example, val -150.5 shows 150.50 in column 4 and adds 150.5 to footer
            ' 4.
            If Billrs.Fields("val").Value <= 0 Then
                Section_Info(4) = FormatAmount(Billrs.Fields("val").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)


                ' A blank footer is set to 0 first so that CDbl can read it. The total is stored
                ' back as text rounded to 2 places.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Billrs.Fields("val").Value * (-1)), 2)
            Else
                Section_Info(5) = FormatAmount(Billrs.Fields("val").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(Billrs.Fields("val").Value), 2)
            End If
            tmplist = New ListViewItem(Section_Info)

            ' Red marks the voucher rows themselves. Each tag holds vchcode, series code and
            ' voucher type separated by semicolons.
            tmplist.ForeColor = Color.Red
            tmplist.Tag = Billrs.Fields("vchcode").Value & ";" & Billrs.Fields("seriescode").Value & ";" & Billrs.Fields("vchtype").Value & ";"
            MastList.Items.Add(tmplist)

            ' At least one row has now been listed, so the no-data message is not shown.
            IsDateHeader = False
EndofTheLoop:


            ' Rows skipped by the balance check arrive here through EndofTheLoop.
            Billrs.MoveNext()


        End While

        ' The loop writes a voucher's details only when the next voucher appears, so the last
        ' listed voucher gets them here.
        If ReportFilters(3) = "Y" Then

            If HasPrevVoucher = True Then
                vchnarrrs = New ADODB.Recordset
                SqlStr = "select narration1 from tran1"
                SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "
                vchnarrrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                While vchnarrrs.EOF = False
                    Section_Info(0) = ""
                    Section_Info(1) = ""
                    Section_Info(2) = ""
                    Section_Info(3) = ""
                    Section_Info(4) = ""
                    Section_Info(5) = ""
                    Section_Info(6) = ""

                    If Len(vchnarrrs.Fields("narration1").Value) <> 0 Then
                        Section_Info(3) = vchnarrrs.Fields("narration1").Value
                        tmplist = New ListViewItem(Section_Info)
                        tmplist.ForeColor = System.Drawing.Color.Blue
                        ' These tags come from moneyValue, tmpSeriesCode and tmpVchType and have
                        ' no trailing semicolon.
                        tmplist.Tag = moneyValue & ";" & tmpSeriesCode & ";" & tmpVchType
                        MastList.Items.Add(tmplist)
                    End If

                    vchnarrrs.MoveNext()
                End While
            End If
        End If

        If ReportFilters(5) = "Y" Then

            If HasPrevVoucher = True Then
                ' Billrs is reused here because the main rows have all been read.
                Billrs = New ADODB.Recordset

                SqlStr = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "
                SqlStr = SqlStr & " where trantype in (1 , 2) and vchcode=" & moneyValue & "  "
                SqlStr = SqlStr & " order by trantype,srno"

                Billrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                While Billrs.EOF = False


                    Section_Info(0) = ""
                    Section_Info(1) = ""
                    Section_Info(2) = ""
                    Section_Info(3) = ""
                    Section_Info(4) = ""
                    Section_Info(5) = ""
                    Section_Info(6) = ""

                    If Billrs.Fields("trantype").Value = 1 Then
                        If Billrs.Fields("v145").Value < 0 Then
                            Section_Info(3) = Billrs.Fields("ItemName").Value & " :       " & FormatAmount(Billrs.Fields("v145").Value * (-1), 2) & "      @        " & FormatAmount(Billrs.Fields("v2").Value, 2) & "        =    " & FormatAmount(Billrs.Fields("v11").Value, 2)
                        Else
                            Section_Info(3) = Billrs.Fields("ItemName").Value & " :       " & FormatAmount(Billrs.Fields("v145").Value, 2) & "      @        " & FormatAmount(Billrs.Fields("v2").Value, 2) & "        =    " & FormatAmount(Billrs.Fields("v11").Value, 2)
                        End If
                    Else
                        If Billrs.Fields("trantype").Value = 2 Then
                            If Billrs.Fields("v7").Value = 0 Then
                                Section_Info(3) = Billrs.Fields("ItemName").Value & "  =  " & FormatAmount(Billrs.Fields("v1").Value + Billrs.Fields("v2").Value, 2)
                            Else
                                If Billrs.Fields("v7").Value <> 0 Then
                                    If Billrs.Fields("v1").Value + Billrs.Fields("v2").Value > 0 Then
                                        Section_Info(3) = Billrs.Fields("ItemName").Value & "       @   " & FormatAmount(Billrs.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(Billrs.Fields("v1").Value + Billrs.Fields("v2").Value, 2)
                                    Else
                                        Section_Info(3) = Billrs.Fields("ItemName").Value & "       @   " & FormatAmount(Billrs.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(Billrs.Fields("v1").Value + (Billrs.Fields("v2").Value * (-1)), 2)
                                    End If

                                End If
                            End If
                        End If
                    End If
                    tmplist = New ListViewItem(Section_Info)
                    tmplist.ForeColor = Color.Chocolate
                    tmplist.Tag = moneyValue & ";" & tmpSeriesCode & ";" & tmpVchType
                    MastList.Items.Add(tmplist)

                    Billrs.MoveNext()
                End While
            End If

            If HasPrevVoucher = True Then
                Billrs = New ADODB.Recordset

                SqlStr = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode) as amount from tran2 "
                SqlStr = SqlStr & " where trantype = 1 and vchcode=" & moneyValue & "  "
                SqlStr = SqlStr & " group by vchcode"
                Billrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                While Billrs.EOF = False
                    Section_Info(0) = ""
                    Section_Info(1) = ""
                    Section_Info(2) = ""
                    Section_Info(3) = ""
                    Section_Info(4) = ""
                    Section_Info(5) = ""
                    Section_Info(6) = ""
                    If Billrs.Fields("totalqty").Value > 0 Then
                        Section_Info(3) = "**** Total Qty = " & FormatQty(Billrs.Fields("totalqty").Value, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(Billrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    Else
                        Section_Info(3) = "**** Total Qty = " & FormatQty(Billrs.Fields("totalqty").Value * (-1), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(Billrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    End If


                    tmplist = New ListViewItem(Section_Info)
                    tmplist.ForeColor = Color.Chocolate
                    tmplist.Tag = moneyValue & ";" & tmpSeriesCode & ";" & tmpVchType
                    MastList.Items.Add(tmplist)

                    Billrs.MoveNext()
                End While
            End If
        End If

        If ReportFilters(6) = "Y" Then

            If HasPrevVoucher = True Then
                Cntrlrs = New ADODB.Recordset
                SqlStr = "select method,refno,amount,duedate,dc from masteropening "

                SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "


                Cntrlrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                While Cntrlrs.EOF = False
                    Section_Info(0) = ""
                    Section_Info(1) = ""
                    Section_Info(2) = ""
                    Section_Info(3) = ""
                    Section_Info(4) = ""
                    Section_Info(5) = ""
                    Section_Info(6) = ""

                    Amount = 0
                    If Cntrlrs.Fields("dc").Value = 1 Then
                        Amount = FormatAmount(Cntrlrs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                    ElseIf Cntrlrs.Fields("dc").Value = 2 Then
                        Amount = FormatAmount(Cntrlrs.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                    End If

                    Section_Info(3) = Cntrlrs.Fields("method").Value & " :" & Cntrlrs.Fields("refno").Value & "     Amt. " & Amount & "     Due Date : " & Cntrlrs.Fields("duedate").Value
                    tmplist = New ListViewItem(Section_Info)
                    tmplist.ForeColor = Color.CornflowerBlue
                    tmplist.Tag = moneyValue & ";" & tmpSeriesCode & ";" & tmpVchType
                    MastList.Items.Add(tmplist)

                    Cntrlrs.MoveNext()
                End While

            End If
        End If


        If ReportFilters(4) = "Y" Then

            If HasPrevVoucher = True Then
                Cntrlrs = New ADODB.Recordset
                SqlStr = "select srno,caption  from  masteroptional"
                ' tmpSeriesCode holds the series of the last listed row.
                SqlStr = SqlStr & " where  mastercode=" & tmpSeriesCode & "  "
                Cntrlrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                Dim opt As String

                opt = "aaaaaaaaaa"
                While Cntrlrs.EOF = False
                    Section_Info(0) = ""
                    Section_Info(1) = ""
                    Section_Info(2) = ""
                    Section_Info(3) = ""
                    Section_Info(4) = ""
                    Section_Info(5) = ""
                    Section_Info(6) = ""
                    opt = "op" & Cntrlrs.Fields("srno").Value
                    vchnarrrs = New ADODB.Recordset
                    SqlStr = "select " & opt & " as opt from  vchotherinfo"
                    SqlStr = SqlStr & " where  vchcode=" & moneyValue & "  "
                    vchnarrrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                    While vchnarrrs.EOF = False

                        Section_Info(3) = Cntrlrs.Fields("caption").Value & " : " & vchnarrrs.Fields("opt").Value
                        tmplist = New ListViewItem(Section_Info)
                        tmplist.ForeColor = Color.Brown
                        tmplist.Tag = moneyValue & ";" & tmpSeriesCode & ";" & tmpVchType
                        MastList.Items.Add(tmplist)
                        vchnarrrs.MoveNext()
                    End While
                    Cntrlrs.MoveNext()
                End While
            End If
        End If


        ' Shown only when every row was skipped or no row was returned.
        If IsDateHeader = True Then
            Dim frm As New frmMsgOk
            Index34 = 0
            frm.MessageImage.Image = My.Resources.WithError
            frm.TitleLabel.Text = "Data not Found !"
            frm.MessageLabel.Text = "No Mismatched Vouchers Found."
            frm.ShowDialog()
            frm.Dispose()
        End If
' An abort jumps here, skipping the final pass and the no-data message.
EndOfReport:
        ' Both flags are set to True whether the report finished or was aborted.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True

        PrgressBar.Visible = False
        ' Lets the form repaint after the progress bar is hidden.
        Application.DoEvents()
    End Sub

End Class
