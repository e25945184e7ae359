' Builds a job card status report in a details-view ListView from OpenJobCardRef rows for one
' voucher code within a date range. ReportFilters carries the inputs by position: 0 and 1 the from
' and to dates, 2 the voucher code, 3 a Y flag for parameter rows, 4 the unit choice (Main,
' Alternate or Sub) and 5 the status to show (Working, Pending or Completed). Each matching record
' becomes one row, and its quantity is added into Throw_Total_Footer at the quantity column's
' index. Optional green rows list item parameters. The shared flags reportAbort and tmpentercnt
' stop and close out the run.
Partial Public Class ProdRepModule

    Public Sub LoadOpenJobCardDetailed2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
             , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                         , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
                                         , ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmgbl As Long


        ' When the refresh box is checked and ReportReload is already True from an earlier call,
        ' the report is not rebuilt. The method sets the same finishing flags as a normal run,
        ' hides the progress bar, lets pending window messages run and returns.
        If RefreshReport.Checked = True And ReportReload = True Then tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents() : Exit Sub

        ' Marking the report as loaded here is what makes the guard above return on a later call
        ' while the refresh box stays checked.
        ReportReload = True
        LableHading.Text = "Job Card Status"
        ' Both items and columns are cleared so that a rebuild with a different unit choice starts
        ' from an empty layout.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Fills the header and footer labels and the total footer array before any rows are added.
        ' The loop below only adds into Throw_Total_Footer slots, turning blank ones into zero
        ' first.
        modRnd.FindReportFooterFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' J is the running column index within MyStr for the row being built. It is a Double but
        ' only takes whole values.
        Dim J As Double = 0
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 160, HorizontalAlignment.Left)

        ' Only the one unit pair matching ReportFilters(4) is added. Alternate and Sub columns
        ' also need the AltUnit or SubUnit setting, so with Alternate chosen and AltUnit off, the
        ' Status column moves from index 6 to index 4.
        If ReportFilters(4) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If

        If ReportFilters(4) = "Alternate" Then
            If AltUnit Then MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            If AltUnit Then MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If

        If ReportFilters(4) = "Sub" Then
            If SubUnit Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            If SubUnit Then MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        generateMasterColumns("OpenJobCardDetailed2", MastList)

        ' Shared row buffer of 51 slots, reused for every row. Each ListViewItem is built from the
        ' whole array.
        Dim MyStr(50) As String

        Dim aListItem As ListViewItem
        ' These three hold the per-record values that decide the status branch. Each is reset to 0
        ' per record, so a NULL column reads as zero.
        Dim StatusType As Double = 0
        Dim method As Double = 0
        Dim PMainQty As Double = 0
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        If Comp_CompanyDateType = BS_Date Then
            Lbl_Header5.Text = "From : " & AssignBSDate(CDate(ReportFilters(0))) & " To : " & AssignBSDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' Returns one row per job card reference. Names for item, party, process and each unit
        ' come from Master1 by code through correlated subqueries.
        Dim SQLstr As String = "select dated,vchno,refcode,statustype,vchcode,"
        SQLstr = SQLstr & " (select name from Master1 as m where Code=OpenJobCardRef.ItemCode) as item_name,"
        SQLstr = SQLstr & " (select name from Master1 as m where Code=OpenJobCardRef.PartyCode) as party_name,"
        SQLstr = SQLstr & " (select name from Master1 as m where Code=OpenJobCardRef.ProcessCode) as process,"
        ' method1 is the method of one VchItemRef row with the same refcode, chosen by TOP 1 with
        ' no ORDER BY. It is NULL when no such row exists.
        SQLstr = SQLstr & "  (select top 1 method from VchItemRef as v where v.refcode=OpenJobCardRef.refcode) as method1,"
        SQLstr = SQLstr & " MainQty,(select name from Master1 as m where Code=OpenJobCardRef.MainUnit) as main_unit,"
        SQLstr = SQLstr & " AltQty, (select name from Master1 as m where Code=OpenJobCardRef.AltUnit ) as alt_unit,"
        ' pmq totals the main quantity of VchItemRef rows for this refcode whose method is 1 or 2.
        ' It is NULL when none exist, which the loop treats as 0.
        SQLstr = SQLstr & "  (select sum(mainqty) from VchItemRef as v where v.refcode=OpenJobCardRef.refcode and v.method in (1,2)) as pmq,"
        SQLstr = SQLstr & " SubQty , (select name from Master1 as m where Code=OpenJobCardRef.SubUnit ) as sub_unit"

        SQLstr = SQLstr & " from OpenJobCardRef where vchcode=" & Val(ReportFilters(2)) & ""
        ' Both date bounds are inclusive, and rows come back sorted by process code, which sets
        ' the list order.
        SQLstr = SQLstr & " and dated >= " & FormatDateTime(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & ""
        SQLstr = SQLstr & " order by ProcessCode  "
        Dim mainRs As New ADODB.Recordset
        mainRs = apstrCon.RunSqlQueryReturn(SQLstr, 1)

        ' tmgbl counts records for the progress bar, starting at 1 so the first record already
        ' shows progress.
        tmgbl = 1
        Do While mainRs.EOF = False

            ' Returning here on reportAbort leaves the progress bar visible and the rows added so
            ' far in the list, unlike a normal finish.
            If reportAbort = True Then Exit Sub

            ' Percent done comes from the record count: with 4 records the bar shows 25, 50, 75
            ' and 100. It advances for every record, including those the status filter skips.
            PrgressBar.Value = CInt(tmgbl / mainRs.RecordCount * 100)
            tmgbl = tmgbl + 1

            ' Slots 0 to 17 are blanked per record so that a short row, such as one with no unit
            ' column, does not carry text from the previous record.
            MyStr(0) = ""
            MyStr(1) = ""
            MyStr(2) = ""
            MyStr(3) = ""
            MyStr(4) = ""
            MyStr(5) = ""
            MyStr(6) = ""
            MyStr(7) = ""
            MyStr(8) = ""
            MyStr(9) = ""
            MyStr(10) = ""
            MyStr(11) = ""
            MyStr(12) = ""
            MyStr(13) = ""
            MyStr(14) = ""
            MyStr(15) = ""
            MyStr(16) = ""
            MyStr(17) = ""

            StatusType = 0
            method = 0
            PMainQty = 0
            J = 0

            ' NULL values keep the zero set above, so a card with no VchItemRef rows has method 0
            ' and PMainQty 0.
            If IsDBNull(mainRs.Fields("statustype").Value) = False Then StatusType = mainRs.Fields("statustype").Value
            If IsDBNull(mainRs.Fields("method1").Value) = False Then method = mainRs.Fields("method1").Value
            If IsDBNull(mainRs.Fields("pmq").Value) = False Then PMainQty = mainRs.Fields("pmq").Value

            ' All three status rules require statustype 0. Working needs method 1. Pending needs
            ' any other method, including 0 from a missing VchItemRef row. Completed needs
            ' PMainQty 0. The Pending and Completed tests overlap, so one card can appear under
            ' both filters on separate runs.
            If ReportFilters(5) = "Working" Then
                If StatusType = 0 And method = 1 Then
                    If Comp_CompanyDateType = BS_Date Then
                        MyStr(J) = AssignBSDate(CDate((mainRs.Fields("dated").Value)))
                    Else
                        MyStr(J) = Format((mainRs.Fields("dated").Value), "dd-MM-yyyy")
                    End If

                    J = J + 1
                    MyStr(J) = Trim(mainRs.Fields("vchno").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("item_name").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("process").Value)
                    J = J + 1

                    ' The quantity goes into the column at index J, and the same index in
                    ' Throw_Total_Footer accumulates the total, rounded to two places after each
                    ' add. With Main chosen, J is 4 here, so two records with MainQty 3 and 2.5
                    ' leave Throw_Total_Footer(4) at 5.5.
                    If ReportFilters(4) = "Main" Then
                        MyStr(J) = RoundDouble((mainRs.Fields("MainQty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("MainQty").Value), 2)
                        J = J + 1
                        ' The unit name is written only when it is not NULL; otherwise the slot
                        ' keeps the blank set at the start of the record.
                        If IsDBNull(mainRs.Fields("main_unit").Value) = False Then MyStr(J) = mainRs.Fields("main_unit").Value
                        J = J + 1
                    End If

                    ' With AltUnit off nothing is added and J stays put, matching the columns
                    ' created above.
                    If ReportFilters(4) = "Alternate" Then
                        If AltUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("AltQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("AltQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("alt_unit").Value) = False Then MyStr(J) = mainRs.Fields("alt_unit").Value
                            J = J + 1
                        End If
                    End If
                    If ReportFilters(4) = "Sub" Then
                        If SubUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("SubQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("SubQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("sub_unit").Value) = False Then MyStr(J) = Trim(mainRs.Fields("sub_unit").Value)
                            J = J + 1
                        End If
                    End If
                    ' The status text always takes the slot after the last filled column, which
                    ' lines up with the Status column added last in the header.
                    MyStr(J) = "Working"
                    J = J + 1
                    aListItem = New ListViewItem(MyStr)

                    ' Tag holds a semicolon-separated key: OpenJobCardDetailed3, the two dates,
                    ' this refcode, the Y flag and the unit choice, with a trailing semicolon. The
                    ' same format is used in every branch and on parameter rows.
                    aListItem.Tag = "OpenJobCardDetailed3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & mainRs.Fields("refcode").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(aListItem)
                End If
            ElseIf ReportFilters(5) = "Pending" Then
                ' Same row layout as the Working branch, differing only in the status test and the
                ' Pending label.
                If StatusType = 0 And method <> 1 Then
                    If Comp_CompanyDateType = BS_Date Then
                        MyStr(J) = AssignBSDate(CDate((mainRs.Fields("dated").Value)))
                    Else
                        MyStr(J) = Format((mainRs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    J = J + 1
                    MyStr(J) = Trim(mainRs.Fields("vchno").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("item_name").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("process").Value)
                    J = J + 1

                    If ReportFilters(4) = "Main" Then
                        MyStr(J) = RoundDouble((mainRs.Fields("MainQty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("MainQty").Value), 2)
                        J = J + 1
                        If IsDBNull(mainRs.Fields("main_unit").Value) = False Then MyStr(J) = mainRs.Fields("main_unit").Value
                        J = J + 1
                    End If

                    If ReportFilters(4) = "Alternate" Then
                        If AltUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("AltQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("AltQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("alt_unit").Value) = False Then MyStr(J) = mainRs.Fields("alt_unit").Value
                            J = J + 1
                        End If
                    End If
                    If ReportFilters(4) = "Sub" Then
                        If SubUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("SubQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("SubQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("sub_unit").Value) = False Then MyStr(J) = Trim(mainRs.Fields("sub_unit").Value)
                            J = J + 1
                        End If
                    End If
                    MyStr(J) = "Pending"
                    J = J + 1
                    aListItem = New ListViewItem(MyStr)
                    aListItem.Tag = "OpenJobCardDetailed3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & mainRs.Fields("refcode").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(aListItem)
                End If
            ElseIf ReportFilters(5) = "Completed" Then
                ' Same row layout again; here the test uses the pmq total rather than the method.
                If StatusType = 0 And PMainQty = 0 Then
                    If Comp_CompanyDateType = BS_Date Then
                        MyStr(J) = AssignBSDate(CDate((mainRs.Fields("dated").Value)))
                    Else
                        MyStr(J) = Format((mainRs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    J = J + 1
                    MyStr(J) = Trim(mainRs.Fields("vchno").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("item_name").Value)
                    J = J + 1
                    MyStr(J) = (mainRs.Fields("process").Value)
                    J = J + 1

                    If ReportFilters(4) = "Main" Then
                        MyStr(J) = RoundDouble((mainRs.Fields("MainQty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("MainQty").Value), 2)
                        J = J + 1
                        If IsDBNull(mainRs.Fields("main_unit").Value) = False Then MyStr(J) = mainRs.Fields("main_unit").Value
                        J = J + 1
                    End If

                    If ReportFilters(4) = "Alternate" Then
                        If AltUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("AltQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("AltQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("alt_unit").Value) = False Then MyStr(J) = mainRs.Fields("alt_unit").Value
                            J = J + 1
                        End If
                    End If
                    If ReportFilters(4) = "Sub" Then
                        If SubUnit Then
                            MyStr(J) = RoundDouble((mainRs.Fields("SubQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = RoundDouble(CDbl(Throw_Total_Footer(J)) + CDbl(mainRs.Fields("SubQty").Value), 2)
                            J = J + 1
                            If IsDBNull(mainRs.Fields("sub_unit").Value) = False Then MyStr(J) = Trim(mainRs.Fields("sub_unit").Value)
                            J = J + 1
                        End If
                    End If
                    MyStr(J) = "Completed"
                    J = J + 1
                    aListItem = New ListViewItem(MyStr)
                    aListItem.Tag = "OpenJobCardDetailed3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & mainRs.Fields("refcode").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(aListItem)
                End If
            End If
            ' With ReportFilters(3) set to Y, parameter rows follow the job card record. The query
            ' filters only on the voucher code.
            If ReportFilters(3) = "Y" Then
                Dim jiRs As New ADODB.Recordset

                SQLstr = " select  Para1, Para2, Para3, Para4, Para5  from ItemParameterDetails where vchcode=" & Val(ReportFilters(2)) & " "
                jiRs = apstrCon.RunSqlQueryReturn(SQLstr, 1)

                Do Until jiRs.EOF = True
                    If reportAbort = True Then Exit Sub
                    ' Only MyStr(2) carries text on these rows; slots 0, 1 and 3 to 15 are
                    ' blanked.
                    MyStr(0) = ""
                    MyStr(1) = ""
                    MyStr(2) = ""
                    ' NumberofParameter picks how many of Para1 to Para5 are joined with " , " in
                    ' the Item Name column. Any value outside 1 to 4 joins all five.
                    If udtInvParameterDet.NumberofParameter = 1 Then
                        MyStr(2) = MasterParameterCode2Name(jiRs.Fields("Para1").Value) & ""
                    ElseIf udtInvParameterDet.NumberofParameter = 2 Then
                        MyStr(2) = MasterParameterCode2Name(jiRs.Fields("Para1").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para2").Value)
                    ElseIf udtInvParameterDet.NumberofParameter = 3 Then
                        MyStr(2) = MasterParameterCode2Name(jiRs.Fields("Para1").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para2").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para3").Value)
                    ElseIf udtInvParameterDet.NumberofParameter = 4 Then
                        MyStr(2) = MasterParameterCode2Name(jiRs.Fields("Para1").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para2").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para3").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para4").Value)
                    Else
                        MyStr(2) = MasterParameterCode2Name(jiRs.Fields("Para1").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para2").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para3").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para4").Value) & " , " & MasterParameterCode2Name(jiRs.Fields("Para5").Value)
                    End If
                    MyStr(3) = ""
                    MyStr(4) = ""
                    MyStr(5) = ""
                    MyStr(6) = ""
                    MyStr(7) = ""
                    MyStr(8) = ""
                    MyStr(9) = ""
                    MyStr(10) = ""
                    MyStr(11) = ""
                    MyStr(12) = ""
                    MyStr(13) = ""
                    MyStr(14) = ""
                    MyStr(15) = ""
                    aListItem = New ListViewItem(MyStr)
                    ' The tag reuses the parent record's refcode, so these green rows share its
                    ' key.
                    aListItem.Tag = "OpenJobCardDetailed3;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & mainRs.Fields("refcode").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    aListItem.ForeColor = Color.Green
                    MastList.Items.Add(aListItem)
                    jiRs.MoveNext()
                Loop
            End If
            ' The inner parameter loop has finished by this point, so advancing here moves to the
            ' next job card.
            mainRs.MoveNext()
        Loop
        ' A normal finish mirrors the early exit at the top: flags set, progress bar hidden and
        ' pending messages processed.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
