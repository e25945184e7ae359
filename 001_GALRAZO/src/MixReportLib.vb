Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' Lists each party in the chosen account group with purchase quantity and amount per quarter
    ''' of the books year. ReportFilters items: 0 = "Y" limits to the cost centre named in item 1; 3
    ''' = "Y" shows quantity with amount, "N" amounts only; 4 is the group name. Throw_Total_Footer
    ''' receives running column totals.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardQuarterly2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim CreditProject, DebitProject As Double
        Dim CreditProject1, DebitProject1, CreditProject2, DebitProject2, CreditProject3, DebitProject3 As Double
        Dim Tot_CreditProject, Tot_DebitProject As Double
        Dim mcode As Long
        ' A call made while a load is running, with refresh checked, acts as cancel. It sets the
        ' abort flag that the running loops test, hides the progress bar and returns without
        ' reloading.
        If RefreshReport.Checked = True And ReportReload = True Then
            bkj.tmpentercnt = True
            bkj.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

            GoTo EndLn
        End If
        ' The next call with refresh checked takes the cancel path above until EndLn runs.
        ReportReload = True
        LableHading.Text = "Standard - Quarterly"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Month1(12) As Object
        Dim MonthNo(12) As Object
        Dim BookStartsFrom As DateTime
        BookStartsFrom = bkj.Comp_BooksFrom
        ' MonthNo(i) is the calendar month of the i-th month of the books year, and each run of
        ' three entries is one quarter. For books starting in April: MonthNo(0)=4, MonthNo(8)=12,
        ' MonthNo(9)=1, so Q4 is months 1, 2 and 3.
        For i As Integer = 0 To 11
            Month1(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, BookStartsFrom))), 1, 3)
            MonthNo(i) = Month(DateAdd(DateInterval.Month, i, BookStartsFrom))
        Next

        Dim LedgLed As New ADODB.Recordset
        MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)


        ' Column order must match the text1 indexes filled below. With "Y", text1(1) to (10) hold
        ' quantity and amount pairs for Q1 to Q4, then the totals. With "N", text1(1) to (5) hold
        ' the amounts.
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Q1 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(3) = "N" Then
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        acname("PurchasePartyGroupWiseStandardQuarterly2", MastList)
        Dim text1(100) As String
        Dim fs As System.Windows.Forms.ListViewItem
        fs = New System.Windows.Forms.ListViewItem

        ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportFilters.Item(0) = "Y" Then
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(4) & " , MC : " & ReportFilters.Item(1)
        Else
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(4) & " , ALL MCs"
        End If

        Lbl_Header5.Text = "Quaterly"

        ' Parties are type-2 masters under the chosen group that appear as v150 on purchase rows
        ' (trantype 1, vchtype 2 or 10).
        Dim SourceSql As String = "select code,name from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (2,10)) and parentgrp in (" & AccountMaster.MasterName2Code(ReportFilters.Item(4), 1, 0) & ")"
        Dim Sourcerecord As New ADODB.Recordset
        Sourcerecord = ExeQuery.RunSqlQueryReturn(SourceSql, 1)
        bki = 1
        If Sourcerecord.RecordCount > 0 Then
            While Not Sourcerecord.EOF
                ' The abort flag is checked once per party and once per month row, so a cancel
                ' stops within one row.
                If bkj.reportAbort = True Then
                    GoTo EndLn
                End If

                ' Progress is the share of parties reached. For example, party 5 of 20 gives 25,
                ' and the last party gives 100. The RecordCount > 0 test above keeps this from
                ' dividing by zero.
                PrgressBar.Value = ((bki / Sourcerecord.RecordCount) * 100)
                bki = bki + 1


                ' text1 and the per-party totals are reused across rows. They are cleared whenever
                ' the party code differs from the previous row's, so one party's sums never carry
                ' into the next.
                If mcode = 999999999999999999 Or mcode <> Sourcerecord.Fields("code").Value Then
                    text1(0) = ""
                    text1(1) = ""
                    text1(2) = ""
                    text1(3) = ""
                    text1(4) = ""
                    text1(5) = ""
                    text1(6) = ""
                    text1(7) = ""
                    text1(8) = ""
                    text1(9) = ""
                    text1(10) = ""
                    text1(11) = ""
                    text1(12) = ""
                    text1(13) = ""

                    CreditProject = 0 : DebitProject = 0
                    CreditProject1 = 0 : DebitProject1 = 0
                    CreditProject2 = 0 : DebitProject2 = 0
                    CreditProject3 = 0 : DebitProject3 = 0
                    Tot_CreditProject = 0 : Tot_DebitProject = 0
                End If

                If mcode <> Sourcerecord.Fields("code").Value Then
                    text1(0) = Sourcerecord.Fields("name").Value
                End If


                ' The per-party query sums purchase rows by calendar month. Under Acc_Model the
                ' month column is left unnamed, so it is read by position as Fields(0) in both
                ' forms. The outer filter v.qty<>0 drops months whose net quantity is zero, so
                ' their amount is not counted either.
                Dim rs As String = "select * from(select "
                If gs.Acc_Name = "Acc_Model" Then
                    rs = rs & " month(tran2.dated)"
                Else
                    rs = rs & " month(tran2.dated) as m"
                End If
                rs = rs & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & CLng(Sourcerecord.Fields("code").Value) & "))as party,"
                rs = rs & "(select code from master1 as m where m.code in (" & CLng(Sourcerecord.Fields("code").Value) & "))as partycode "
                rs = rs & "from tran2 where vchtype in (2,10) and v150=" & CLng(Sourcerecord.Fields("code").Value) & " and trantype=1 "
                ' The cost-centre filter matches mastercode2 against the codes found for the name
                ' in item 1.
                If ReportFilters.Item(0) = "Y" Then
                    rs = rs & _
                    "  and mastercode2 in (" & _
                    AccountMaster.MasterName2Code(ReportFilters.Item(1), 11, 0) & _
                        ")"
                End If
                rs = rs & " group by month(tran2.dated)) as v where v.qty<>0"
                LedgLed = ExeQuery.RunSqlQueryReturn(rs, 1)

                Dim month As String = ""
                ' mcode is set to the sentinel here, then to the current code below before the
                ' next pass.
                mcode = 999999999999999999
                Dim ChkMName As Object = ""
                If LedgLed.RecordCount <> 0 Then
                    While Not LedgLed.EOF
                        If bkj.reportAbort = True Then
                            GoTo EndLn
                        End If

                        'check month wise amount
                        If (LedgLed.Fields(0).Value = MonthNo(0) Or LedgLed.Fields(0).Value = MonthNo(1) Or LedgLed.Fields(0).Value = MonthNo(2)) Then
                            CreditProject = CreditProject + LedgLed.Fields("qty").Value
                            DebitProject = DebitProject + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(3) Or LedgLed.Fields(0).Value = MonthNo(4) Or LedgLed.Fields(0).Value = MonthNo(5)) Then
                            CreditProject1 = CreditProject1 + LedgLed.Fields("qty").Value
                            DebitProject1 = DebitProject1 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(6) Or LedgLed.Fields(0).Value = MonthNo(7) Or LedgLed.Fields(0).Value = MonthNo(8)) Then
                            CreditProject2 = CreditProject2 + LedgLed.Fields("qty").Value
                            DebitProject2 = DebitProject2 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(9) Or LedgLed.Fields(0).Value = MonthNo(10) Or LedgLed.Fields(0).Value = MonthNo(11)) Then
                            CreditProject3 = CreditProject3 + LedgLed.Fields("qty").Value
                            DebitProject3 = DebitProject3 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        End If


                        LedgLed.MoveNext()
                    End While
                End If

                ' Footer index equals column index: 1 to 5 here, 1 to 10 in quantity mode. A blank
                ' footer entry starts at 0 before the running sum. A zero total leaves both the
                ' cell and the footer entry untouched.
                If ReportFilters.Item(3) = "N" Then
                    If DebitProject <> 0 Then
                        text1(1) = g(DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = g(Throw_Total_Footer(1) + DebitProject, 2)
                    End If
                    If DebitProject1 <> 0 Then
                        text1(2) = g(DebitProject1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = g(Throw_Total_Footer(2) + DebitProject1, 2)
                    End If
                    If DebitProject2 <> 0 Then
                        text1(3) = g(DebitProject2, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = g(Throw_Total_Footer(3) + DebitProject2, 2)
                    End If
                    If DebitProject3 <> 0 Then
                        text1(4) = g(DebitProject3, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = g(Throw_Total_Footer(4) + DebitProject3, 2)
                    End If

                    If Tot_DebitProject <> 0 Then
                        text1(5) = g(Tot_DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = g(Throw_Total_Footer(5) + Tot_DebitProject, 2)
                    End If



                ElseIf ReportFilters.Item(3) = "Y" Then
                    If CreditProject <> 0 Then
                        text1(1) = g(CreditProject, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = g(Throw_Total_Footer(1) + CreditProject, 2)
                    End If
                    If DebitProject <> 0 Then
                        text1(2) = g(DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = g(Throw_Total_Footer(2) + DebitProject, 2)
                    End If
                    If CreditProject1 <> 0 Then
                        text1(3) = g(CreditProject1, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = g(Throw_Total_Footer(3) + CreditProject1, 2)
                    End If
                    If DebitProject1 <> 0 Then
                        text1(4) = g(DebitProject1, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = g(Throw_Total_Footer(4) + DebitProject1, 2)
                    End If
                    If CreditProject2 <> 0 Then
                        text1(5) = g(CreditProject2, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = g(Throw_Total_Footer(5) + CreditProject2, 2)
                    End If
                    If DebitProject2 <> 0 Then
                        text1(6) = g(DebitProject2, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = g(Throw_Total_Footer(6) + DebitProject2, 2)
                    End If
                    If CreditProject3 <> 0 Then
                        text1(7) = g(CreditProject3, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = g(Throw_Total_Footer(7) + CreditProject3, 2)
                    End If
                    If DebitProject3 <> 0 Then
                        text1(8) = g(DebitProject3, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = g(Throw_Total_Footer(8) + DebitProject3, 2)
                    End If
                    If Tot_CreditProject <> 0 Then
                        text1(9) = g(Tot_CreditProject, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                            Throw_Total_Footer(9) = 0
                        End If
                        Throw_Total_Footer(9) = g(Throw_Total_Footer(9) + Tot_CreditProject, 2)
                    End If
                    If Tot_DebitProject <> 0 Then
                        text1(10) = g(Tot_DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                            Throw_Total_Footer(10) = 0
                        End If
                        Throw_Total_Footer(10) = g(Throw_Total_Footer(10) + Tot_DebitProject, 2)
                    End If
                End If

                fs = New System.Windows.Forms.ListViewItem(text1)
                ' Tag is a semicolon list: the party name is the second field and ReportFilters
                ' item 1 the eighth. Keep the positions when adding fields.
                fs.Tag = "PartyPurchaseTrans" & ";" & AccountMaster.MasterCode2Name(Sourcerecord.Fields("code").Value) & ";" & "ALL" & ";" & ";" & ";" & "ONE" & ";" & ";" & ReportFilters.Item(1) & ";" & "Name" & ";" & "Main" & ";" & "Y" & ";" & "Y" & ";"

                ' mcode now holds this party's code for the change test at the top of the loop.
                mcode = Sourcerecord.Fields("code").Value
                If mcode = 999999999999999999 Or mcode <> Sourcerecord.Fields("code").Value Then
                    MastList.Items.Add(fs)
                End If

                ' Each party gets a row even when all its quarters are zero; it then shows only
                ' the name.
                MastList.Items.Add(fs)
                Sourcerecord.MoveNext()
            End While
        End If

' Every path ends here: finished, aborted or cancelled. reportAbort is left True, so a later
' cancelling click finds nothing running. DoEvents lets the hidden progress bar repaint.
EndLn:
        bkj.tmpentercnt = True
        bkj.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
