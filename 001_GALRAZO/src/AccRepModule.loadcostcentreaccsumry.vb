' Builds a cost-centre account summary into a ListView. For each master1 row with mastertype 4
' picked by the cost-centre filter (Rs1), and each mastertype 2 row picked by the account filter
' (Rs2), it reads costcenterdetails for the pair. It then sums trancostcenter amounts in the date
' range and adds blue detail rows with a running balance, a Total row and a blank spacer. Column
' totals build up as strings in Throw_Total_Footer(2) to (5). A call made while RefreshReport is
' checked and ReportReload is already True only raises ReportOptions.reportAbort, which the detail
' loops check on each row.
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by index: 0 cost-centre mode, 1 cost-centre group name, 2 single
    ''' cost-centre name, 3 account mode, 4 account group, 5 account name, 6 and 7 the from and to
    ''' dates, 8 a column name spliced into SQL. ReportReload is ByRef, so the caller's flag is
    ''' changed here.
    ''' </summary>
    Public Sub loadcostcentreaccsumry(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim RowData() As String
        Dim Lvi As ListViewItem
        Dim qStr As String
        Dim Rs1 As ADODB.Recordset
        Dim qStr1 As String
        Dim Rs2 As ADODB.Recordset

        Dim rs3 As ADODB.Recordset
        Dim qStr4 As String
        ' Seeds the running balance in the branch where a costcenterdetails row exists.
        Dim OnAccDrAmount As Double
        Dim Dramount As Double
        Dim OpDrAmount As Double
        ' Flag that is 0 before the first detail row of an rs3 pass and 1 after it. It picks
        ' between seeding and adding at the running-balance step.
        Dim drtot As Double
        Dim Cramount As Double
        Dim TranAmount As Double
        Dim ClosingAmount As Double
        Dim gtot As Double
        Dim nettotamt As Double
        Dim qStr3 As String
        Dim rs4 As ADODB.Recordset
        ' Code of the Rs1 row last written to a detail row. It lets only the first detail row of a
        ' cost centre show that cost centre's name. It starts unset and is never reset between
        ' cost centres.
        Dim PKey As Object

        ' These six values serve the branch with no costcenterdetails row. They mirror the role of
        ' OnAccDrAmount, nettotamt, gtot and drtot in the other branch.
        Dim ClDRamt As Double
        Dim ClCRamt As Double
        Dim clAmount As Double
        Dim gclAmount As Double
        Dim nclAmount As Double
        Dim totalclAmount As Double

        ' ReportReload becomes True once a build starts, so a second call with the checkbox ticked
        ' sets the abort flag and hides the bar instead of building again. DoEvents lets pending
        ' window messages run, which includes a build loop that is still running and waiting to
        ' see reportAbort.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any row is built, so a call made while this build is still running takes
            ' the stop branch above.
            ReportReload = True
            LableHading.Text = "Cost Centre - Account Summary"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Called before Lbl_Header4 and Lbl_Header5 are written below, so those later
            ' assignments replace whatever it put in them.
            DefineReportHDFRLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The six columns match RowData indexes 0 to 5 in every row added below.
            MastList.Columns.Add("Cost Centre", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Opn. Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett. Bal.", 150, HorizontalAlignment.Right)

            PrepareReportTemplate("costcentreaccsumry", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' ReportFilters(3) holds the account mode, matched here against the same strings as in the
            ' account filter below. A value matching none of these leaves Lbl_Header4 as
            ' DefineReportHDFRLabels set it.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "AccountName : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "AccountGroup : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "Account:- All Accounts "
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header4.Text = "Account:- Selected"
            End If
            ' Both branches need ReportFilters(6) and (7) to convert with CDate. The same values
            ' are reused in the SQL date range and in each row Tag.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & convDateEnglish(CDate(ReportFilters(6))) & " To : " & convDateEnglish(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            ' Gives eleven slots, 0 to 10. Only 0 to 5 are ever filled, and the same array is
            ' reused for every ListViewItem.
            ReDim RowData(10)

            OpDrAmount = 0
            Dramount = 0
            Cramount = 0

            Rs1 = New ADODB.Recordset

            ' The base query takes every mastertype 4 row. The branches below narrow it.
            qStr = "Select Code,name from master1 as m where m.mastertype=4"

            ' Any ReportFilters(0) value other than the two named strings falls into the last
            ' branch. That branch keeps rows whose parentgrp is the code of the name in
            ' ReportFilters(1).
            If ReportFilters(0) = "ALL Cost Centres" Then
                qStr = qStr & ""
            ElseIf ReportFilters(0) = "One Cost Centre" Then
                ' The code from MasterName2Code is concatenated unquoted. For example, a code of
                ' 12 appends "and m.code=12".
                qStr = qStr & "  and m.code=" & MasterData.MasterName2Code(ReportFilters(2), 4, 0) & ""
            Else
                qStr = qStr & "  and m.code in(select code from master1 as m1 where m1.parentgrp=" & MasterData.MasterName2Code(ReportFilters(1), 3, 0) & ")"
            End If


            ' Each Rs1 row drives a full pass over the account query below, so the work grows with
            ' cost centres times accounts.
            Rs1 = QueryExecutor.RunSqlQueryReturn(qStr, 1)

            While Rs1.EOF = False
                Rs2 = New ADODB.Recordset
                ' This text does not depend on the Rs1 row, so the same account list is fetched
                ' again for each cost centre. Mode "ALL", or any unmatched mode, adds no condition
                ' and takes every mastertype 2 row.
                qStr1 = "Select code,name from master1 as m where m.mastertype=2 "
                If ReportFilters(3) = "ONE" Then
                    ' Single quotes are doubled, so a name such as O'Neil stays inside the
                    ' literal. A row matches on either name or alias.
                    qStr1 = qStr1 & " and  code in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')) "
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' The returned text is followed by " -1 " inside the IN list. For example, a
                    ' return of "5,7," gives "(5,7, -1 )", and an empty return gives "( -1 )".
                    qStr1 = qStr1 & " and  code in (select code from master1 where mastertype=2 and parentgrp in (" & funGetAccountGroupCode(ReportFilters(4), False) & " -1 ) ) "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' TempSelectedAccount is inserted as it stands, so it needs to be a
                    ' comma-separated list of codes for the IN clause to parse.
                    qStr1 = qStr1 & " and  code in (" & ReportOptions.TempSelectedAccount & ") "
                End If

                Rs2 = QueryExecutor.RunSqlQueryReturn(qStr1, 1)
                While Rs2.EOF = False
                    ' Reset for each account, so the previous account's opening, debit and credit
                    ' do not carry over when no costcenterdetails row is found.
                    OpDrAmount = 0
                    Dramount = 0
                    Cramount = 0
                    ' The row is keyed by mastercode equal to the Rs1 code and mastercode2 equal
                    ' to the Rs2 code. drbal sums negative value1 and crbal sums zero or positive
                    ' value1 over trancostcenter rows whose mastercode2 equals the account code,
                    ' with no date limit. SUM over no rows yields NULL, which the IsDBNull checks
                    ' below turn into 0.
                    qStr4 = "select mastercode2 as code,mastercode,amount as opnbal,drcr,(select sum(value1) from trancostcenter as t where t.mastercode2=costcenterdetails.mastercode2 and t.value1<0) as drbal,(select sum(value1) from trancostcenter as t where t.mastercode2=costcenterdetails.mastercode2 and t.value1>=0) as crbal from costcenterdetails where mastercode=" & Rs1.Fields("code").Value & " and mastercode2=" & Rs2.Fields("code").Value & " and len(mastercode2)<>0"
                    rs3 = New ADODB.Recordset
                    rs3 = QueryExecutor.RunSqlQueryReturn(qStr4, 1)
                    ' This chooses the path. If a costcenterdetails row exists, the opening and
                    ' the all-time debit and credit come from it. Otherwise the Else branch starts
                    ' every amount at zero.
                    If rs3.RecordCount > 0 Then
                        While rs3.EOF = False
                            If IsDBNull(rs3.Fields("opnbal").Value) = True Then
                                OpDrAmount = 0
                            Else
                                ' Only drcr equal to 1 flips the sign. For example, opnbal 100
                                ' with drcr 1 gives OpDrAmount -100, while a null or other drcr
                                ' gives 100.
                                If IsDBNull(rs3.Fields("drcr").Value) OrElse rs3.Fields("drcr").Value <> 1 Then
                                    OpDrAmount = CDbl(FormatAmount(rs3.Fields("opnbal").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                Else
                                    OpDrAmount = CDbl(FormatAmount(rs3.Fields("opnbal").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                                End If
                            End If
                            If IsDBNull(rs3.Fields("drbal").Value) = True Then
                                Dramount = 0
                            Else
                                ' drbal is a sum of negatives, so negating it makes Dramount
                                ' positive. For example, -30 becomes 30.
                                Dramount = CDbl(FormatAmount(rs3.Fields("drbal").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace))
                            End If
                            If IsDBNull(rs3.Fields("crbal").Value) = True Then
                                Cramount = 0
                            Else
                                Cramount = CDbl(FormatAmount(rs3.Fields("crbal").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                            End If
                            ' Cleared for each rs3 row, so the running balance restarts from this
                            ' row's opening.
                            OnAccDrAmount = 0
                            ClosingAmount = 0
                            TranAmount = 0
                            nettotamt = 0
                            drtot = 0
                            gtot = 0

                            ' ReportFilters(8) becomes a column name inside the subquery, which
                            ' chooses the master1 column shown as the account name. The filter
                            ' names one mastercode1 and the query groups by it, so rs4 has at most
                            ' one row.
                            qStr3 = "SELECT mastercode1,(select " & ReportFilters(8) & " from master1 as m where m.code=trancostcenter.mastercode1) as accname,sum(value1) as amount from trancostcenter"

                            qStr3 = qStr3 & " where mastercode2=" & Rs1.Fields("code").Value & " and mastercode1=" & Rs2.Fields("code").Value & " "

                            ' Both ends are inclusive. FormatDateLiteral renders the dates for the
                            ' SQL text.
                            qStr3 = qStr3 & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & ""
                            qStr3 = qStr3 & " group by mastercode1"

                            rs4 = New ADODB.Recordset
                            rs4 = QueryExecutor.RunSqlQueryReturn(qStr3, 1)

                            ' ProgressCounter is not declared in this method, so it is shared
                            ' state. It restarts at 1 for each rs4 query, and with a single row
                            ' the bar jumps to 100.
                            ProgressCounter = 1
                            ' The running balance starts from the signed opening. A debit opening
                            ' is negative here.
                            OnAccDrAmount = OpDrAmount
                            If rs4.RecordCount > 0 Then
                                While rs4.EOF = False

                                    ' Exit Sub leaves the rows already added in the list. It skips
                                    ' the flag settings and progress-bar hiding that the normal
                                    ' completion performs.
                                    If ReportOptions.reportAbort = True Then
                                        Exit Sub

                                    Else
                                        'code for perticular cost centre with account
                                        PrgressBar.Value = (ProgressCounter / rs4.RecordCount) * 100
                                        ProgressCounter = ProgressCounter + 1
                                        RowData(0) = ""
                                        RowData(1) = ""
                                        RowData(2) = ""
                                        RowData(3) = ""
                                        RowData(4) = ""
                                        RowData(5) = ""

                                        ' The name is written only when the cost centre differs
                                        ' from the one on the previous detail row. The following
                                        ' rows of the same cost centre leave column 0 blank.
                                        If PKey <> Rs1.Fields("code").Value Then
                                            RowData(0) = Rs1.Fields("name").Value
                                        Else
                                            RowData(0) = ""
                                        End If
                                        PKey = Rs1.Fields("code").Value

                                        RowData(1) = rs4.Fields("accname").Value
                                        ' The opening is shown with its sign flipped, so
                                        ' OpDrAmount -100 displays as 100 with the default
                                        ' decimals.
                                        RowData(2) = FormatAmount(OpDrAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                                        ' The footer cells are strings. A blank cell is set to 0
                                        ' before adding, and each update is formatted again to two
                                        ' decimals. The opening is added once per detail row
                                        ' written.
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + (OpDrAmount * (-1)), 2)

                                        ' After the loop, TranAmount holds the last rs4 amount,
                                        ' which the Total row uses.
                                        TranAmount = rs4.Fields("amount").Value


                                        ' Negative sums go to the debit column as positive values,
                                        ' and positive sums go to the credit column. A zero sum
                                        ' fills neither column, and both footers only get
                                        ' reformatted.
                                        If rs4.Fields("amount").Value < 0 Then
                                            RowData(3) = FormatAmount(rs4.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(rs4.Fields("amount").Value * -1), 2)
                                        Else
                                            RowData(3) = ""


                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + 0, 2)


                                        End If


                                        If rs4.Fields("amount").Value > 0 Then


                                            RowData(4) = FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rs4.Fields("amount").Value), 2)

                                        Else

                                            RowData(4) = ""

                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + 0, 2)


                                        End If

                                        ' The first row seeds from the opening and later rows add
                                        ' to the running total. For example, an opening of -100
                                        ' plus an amount of 40 gives -60, shown as "60.00 Dr" when
                                        ' FormatAmount yields two decimals.
                                        If drtot = 0 Then

                                            nettotamt = OnAccDrAmount + FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                            drtot = 1

                                        Else
                                            gtot = nettotamt + FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                            nettotamt = gtot

                                        End If

                                        ' Negative balances are labelled Dr and zero or positive
                                        ' ones Cr, so a zero balance reads as Cr.
                                        If nettotamt < 0 Then
                                            RowData(5) = FormatAmount(nettotamt * (-1), 2) & " Dr"
                                        Else
                                            RowData(5) = FormatAmount(nettotamt, 2) & " Cr"
                                        End If

                                        Lvi = New ListViewItem(RowData)
                                        Lvi.ForeColor = Color.Blue
                                        ' The Tag is a semicolon-separated record: a fixed
                                        ' "costcentreledger", the cost centre name, "ONE", an
                                        ' empty field, the account name from the ReportFilters(8)
                                        ' column, then the from and to dates. A trailing separator
                                        ' ends it.
                                        Lvi.Tag = "costcentreledger" & ";" & Rs1.Fields("name").Value & ";" & "ONE" & ";" & "" & ";" & rs4.Fields("accname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                                        MastList.Items.Add(Lvi)
                                    End If

                                    rs4.MoveNext()


                                End While

                                ' Columns 3 and 4 are not cleared here. They keep the last detail
                                ' row's values unless one is overwritten below, and the loop
                                ' already blanked the side not used.
                                RowData(0) = ""
                                RowData(1) = "**** Total ****"
                                RowData(2) = FormatAmount(OpDrAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                                ' The in-range amount is added to the all-time sums from
                                ' costcenterdetails. For example, Dramount 30 and TranAmount -20
                                ' give a total debit of 50.
                                If TranAmount < 0 Then
                                    Dramount = Dramount + (TranAmount * (-1))
                                    RowData(3) = FormatAmount(Dramount, 2)
                                End If


                                If TranAmount > 0 Then
                                    Cramount = Cramount + TranAmount
                                    RowData(4) = FormatAmount(Cramount, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                ' Closing is the opening (a debit negative), plus the negated debit,
                                ' plus the credit. For example, OpDrAmount -100, Dramount 30 and
                                ' Cramount 50 give -100 - 30 + 50 = -80, shown as "80.00 Dr" if
                                ' FormatAmount yields two decimals.
                                ClosingAmount = OpDrAmount + (Dramount * (-1)) + Cramount

                                ' The footer adds the absolute closing amount for both Cr and Dr
                                ' rows. For example, closings of -80 and 50 add 130 to
                                ' Throw_Total_Footer(5).
                                If ClosingAmount >= 0 Then
                                    RowData(5) = FormatAmount(ClosingAmount, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + ClosingAmount, 2)
                                Else
                                    RowData(5) = FormatAmount(ClosingAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (ClosingAmount * (-1)), 2)
                                End If

                                ' The Total row has no Tag or colour and does not change PKey.
                                Lvi = New ListViewItem(RowData)
                                MastList.Items.Add(Lvi)

                                RowData(0) = ""
                                RowData(1) = ""
                                RowData(2) = ""
                                RowData(3) = ""
                                RowData(4) = ""
                                RowData(5) = ""

                                ' A blank spacer row separates this account's Total from the rows
                                ' that follow.
                                Lvi = New ListViewItem(RowData)
                                MastList.Items.Add(Lvi)
                            Else
                                ' With no transactions in range, one blue row carries only the
                                ' cost centre name. Its Tag's fifth field is the account name from
                                ' Rs2.
                                RowData(0) = ""
                                RowData(1) = ""
                                RowData(2) = ""
                                RowData(3) = ""
                                RowData(4) = ""
                                RowData(5) = ""


                                ' Column 0 is filled without consulting PKey, and PKey is left as
                                ' it was.
                                RowData(0) = Rs1.Fields("name").Value
                                RowData(1) = ""
                                RowData(2) = ""
                                RowData(3) = ""
                                RowData(4) = ""
                                RowData(5) = ""

                                Lvi = New ListViewItem(RowData)
                                Lvi.ForeColor = Color.Blue
                                Lvi.Tag = "costcentreledger" & ";" & Rs1.Fields("name").Value & ";" & "ONE" & ";" & "" & ";" & Rs2.Fields("name").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                                MastList.Items.Add(Lvi)


                            End If

                            ' Runs for every rs3 row on both sub-paths and adds another blank row.
                            ' After a Total, this makes two blank rows.
                            RowData(0) = ""
                            RowData(1) = ""
                            RowData(2) = ""
                            RowData(3) = ""
                            RowData(4) = ""
                            RowData(5) = ""
                            RowData(0) = ""
                            RowData(1) = ""
                            RowData(2) = ""
                            RowData(3) = ""
                            RowData(4) = ""
                            RowData(5) = ""
                            Lvi = New ListViewItem(RowData)
                            MastList.Items.Add(Lvi)

                            ' If the pair has more than one costcenterdetails row, the whole
                            ' detail and Total block repeats for each one.
                            rs3.MoveNext()
                        End While
                    Else
                        ' With no costcenterdetails row the opening is zero. Dramount and Cramount
                        ' therefore end up holding only the in-range amount.
                        OpDrAmount = 0
                        Dramount = 0
                        Cramount = 0

                        ClDRamt = 0
                        ClCRamt = 0
                        clAmount = 0

                        gclAmount = 0
                        totalclAmount = 0
                        nclAmount = 0

                        qStr3 = "SELECT mastercode1,(select " & ReportFilters(8) & " from master1 as m where m.code=trancostcenter.mastercode1) as accname,sum(value1) as amount from trancostcenter"

                        qStr3 = qStr3 & " where mastercode2=" & Rs1.Fields("code").Value & " and mastercode1=" & Rs2.Fields("code").Value & ""
                        qStr3 = qStr3 & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & ""
                        qStr3 = qStr3 & " group by mastercode1"

                        'code for cost centre with perticular account

                        rs4 = New ADODB.Recordset
                        ' If this query returns no rows, nothing at all is written for this
                        ' account in this branch, not even a spacer.
                        rs4 = QueryExecutor.RunSqlQueryReturn(qStr3, 1)

                        ProgressCounter = 1
                        ' ClDRamt seeds the running balance, and it is always 0 here because
                        ' OpDrAmount was just cleared.
                        ClDRamt = OpDrAmount
                        If rs4.RecordCount > 0 Then
                            While rs4.EOF = False

                                If ReportOptions.reportAbort = True Then
                                    Exit Sub

                                Else
                                    'code for perticular cost centre with account
                                    PrgressBar.Value = (ProgressCounter / rs4.RecordCount) * 100
                                    ProgressCounter = ProgressCounter + 1
                                    RowData(0) = ""
                                    RowData(1) = ""
                                    RowData(2) = ""
                                    RowData(3) = ""
                                    RowData(4) = ""
                                    RowData(5) = ""

                                    If PKey <> Rs1.Fields("code").Value Then
                                        RowData(0) = Rs1.Fields("name").Value
                                    Else
                                        RowData(0) = ""
                                    End If
                                    PKey = Rs1.Fields("code").Value

                                    RowData(1) = rs4.Fields("accname").Value
                                    RowData(2) = FormatAmount(OpDrAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + (OpDrAmount * (-1)), 2)

                                    ' After the loop, clAmount holds the last rs4 amount, which
                                    ' drives the Total row's debit or credit.
                                    clAmount = FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)


                                    If rs4.Fields("amount").Value < 0 Then
                                        RowData(3) = FormatAmount(rs4.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(rs4.Fields("amount").Value * -1), 2)
                                    Else
                                        RowData(3) = ""


                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + 0, 2)


                                    End If



                                    If rs4.Fields("amount").Value > 0 Then


                                        RowData(4) = FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rs4.Fields("amount").Value), 2)

                                    Else

                                        RowData(4) = ""

                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + 0, 2)


                                    End If

                                    ' totalclAmount plays the same first-row flag role as drtot,
                                    ' with gclAmount as the running balance.
                                    If totalclAmount = 0 Then

                                        gclAmount = ClDRamt + FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        totalclAmount = 1

                                    Else
                                        nclAmount = gclAmount + FormatAmount(rs4.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                        gclAmount = nclAmount

                                    End If

                                    If gclAmount < 0 Then
                                        RowData(5) = FormatAmount(gclAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    Else
                                        RowData(5) = FormatAmount(gclAmount, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    End If

                                    Lvi = New ListViewItem(RowData)
                                    Lvi.ForeColor = Color.Blue
                                    ' Unlike the other branch, the Tag's account field here is the
                                    ' Rs2 name, not the ReportFilters(8) column.
                                    Lvi.Tag = "costcentreledger" & ";" & Rs1.Fields("name").Value & ";" & "ONE" & ";" & "" & ";" & Rs2.Fields("name").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                                    MastList.Items.Add(Lvi)
                                End If
                                rs4.MoveNext()

                            End While
                            ' As in the other Total row, column 3 or 4 may still hold the last
                            ' detail row's value unless overwritten.
                            RowData(0) = ""
                            RowData(1) = "**** Total ****"
                            RowData(2) = FormatAmount(OpDrAmount * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If clAmount < 0 Then
                                Dramount = Dramount + (clAmount * (-1))
                                RowData(3) = FormatAmount(Dramount, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If clAmount > 0 Then
                                Cramount = Cramount + clAmount
                                RowData(4) = FormatAmount(Cramount, DefaultInfoSettings.CurrencyDecimalPlace)

                            End If
                            ' With OpDrAmount at 0 this is Cramount minus Dramount. For example,
                            ' clAmount -25 gives Dramount 25 and ClCRamt -25, shown as "25.00 Dr".
                            ClCRamt = (OpDrAmount * (-1)) + (Dramount * (-1)) + Cramount

                            ' As above, the footer adds the absolute closing amount whichever side
                            ' it falls on.
                            If ClCRamt >= 0 Then
                                RowData(5) = FormatAmount(ClCRamt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + ClCRamt, 2)
                            Else
                                RowData(5) = FormatAmount(ClCRamt * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (ClCRamt * (-1)), 2)
                            End If

                            Lvi = New ListViewItem(RowData)
                            MastList.Items.Add(Lvi)


                            RowData(0) = ""
                            RowData(1) = ""
                            RowData(2) = ""
                            RowData(3) = ""
                            RowData(4) = ""
                            RowData(5) = ""

                            Lvi = New ListViewItem(RowData)
                            MastList.Items.Add(Lvi)
                        End If
                    End If

                    ' Advancing Rs2 moves to the next account for the same cost centre. Rs2 is
                    ' queried again for each Rs1 row.
                    Rs2.MoveNext()
                End While

                ' Moving to the next cost centre keeps PKey, which still holds the previous code,
                ' so the new cost centre's first detail row shows its name.
                Rs1.MoveNext()
            End While
            ' On normal completion reportAbort is left True, the same state the stop branch
            ' leaves. Hiding the bar and calling DoEvents let the window repaint with the finished
            ' list.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub
End Class
