' Builds the weighing bridge in statement in a list view. It fills the header labels from the
' report filters, adds columns whose set depends on two Y/N filters, then runs one SQL query over
' the VchWeighBridgeRef entries with method 1 and adds a row for each record kept. Each of those
' entries is linked through refcode to a method 2 entry, which supplies the adjustment date,
' number, type and quantity and so the pending quantity. Column totals build up in
' Throw_Total_Footer, indexed by the same cell position as the row. ReportReload and the refresh
' checkbox make a later call with refresh ticked act as a stop, and the shared reportAbort flag
' ends the row loop early.
Imports ADODB
Imports System.Management
Imports System.Drawing.Printing

Partial Public Class AdvInvRepModule

    Public Sub loadWeighBridgeInlist(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ProgPercent As Long
        ' When refresh is ticked and a load has already run, this call only raises the abort flag
        ' and hides the progress bar; it queries nothing.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            Dim lvitem As System.Windows.Forms.ListViewItem
            Dim ReportRow(20) As String
            Dim TmpStr As String
            Dim m_rs As ADODB.Recordset = New ADODB.Recordset
            Dim mFlag1 As Boolean
            Dim vNetAmount As Double
            Dim vAdjAmount As Double
            Dim mIndex As Double

            ' Set before loading so that the next call with refresh ticked takes the stop path
            ' above.
            ReportReload = True
            LableHading.Text = "Weighing Bridge In Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call SetGridHeadingVariable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call GetGridHeader("WeighBridgeInlist", MastList)

            ' ReportFilters is read by position: 0 account scope, 1 group name, 2 account name, 3
            ' and 4 the date range, 5 series name, 6 the master1 column used for the party name, 7
            ' and 8 the Y/N column switches, 9 the pending filter.
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeLong Then
                Lbl_Header5.Text = "From : " & FormatLongDate(CDate(ReportFilters.Item(3))) & " To : " & FormatLongDate(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' A scope value not listed here leaves Lbl_Header2 unchanged, and the query below adds
            ' no party condition for it either.
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "All Account"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Account"
            End If

            ' The index comments assume both optional column sets are shown; with gross and tare
            ' off, Net Qty is column 4 and every later column moves down by two.
            MastList.Columns.Add("Date", 90, HorizontalAlignment.Right) ' 0
            MastList.Columns.Add("Vch No.", 70, HorizontalAlignment.Left)  '1
            MastList.Columns.Add("Party Name", 180, HorizontalAlignment.Left) '2
            MastList.Columns.Add("Item Detail", 150, HorizontalAlignment.Left) '3
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Gross Weight", 100, HorizontalAlignment.Right) '4
                MastList.Columns.Add("Tare Weight", 100, HorizontalAlignment.Right) '5
            End If
            MastList.Columns.Add("Net Qty.", 100, HorizontalAlignment.Right) '6
            MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left) '7
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Adj. Date", 90, HorizontalAlignment.Left) '8
                MastList.Columns.Add("Adj. Vchno.", 90, HorizontalAlignment.Left) '9
                MastList.Columns.Add("Adj. Vchtype", 100, HorizontalAlignment.Left) '10
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right) '11
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right) '12
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' mIndex follows the cell position as the row is filled, so cells and footer totals
            ' land under the columns actually added.
            mIndex = 0

            TmpStr = "            select dated,vchno,vchtype,vchcode, partycode, refcode "
            ' ReportFilters(6) is put into the SQL as a column name, so the party name shown comes
            ' from whichever master1 column that filter names.
            TmpStr = TmpStr & " , (select  " & ReportFilters.Item(6) & " from master1 as m where m.code=VchWeighBridgeRef.Partycode) as party_name "
            TmpStr = TmpStr & " , (select name from master1 as m where m.code=VchWeighBridgeRef.itemcode) as item_name "
            TmpStr = TmpStr & " , (select v1 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode) as netqty "
            TmpStr = TmpStr & " , (select v162 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode) as grossqty "
            TmpStr = TmpStr & vbTab & ", (select v163 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode) as tareqty "
            TmpStr = TmpStr & " , (select v11 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode) as amt "
            TmpStr = TmpStr & " , (select name from master1 where code in(select v4 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode)) as unit "
            ' The adjustment fields come from the method 2 row that shares this entry's refcode;
            ' when none exists they are all null.
            TmpStr = TmpStr & " , (select vchno from VchWeighBridgeRef as v where v.refcode=VchWeighBridgeRef.refcode and v.method =2) as adjvchno "
            TmpStr = TmpStr & " , (select vchtype from VchWeighBridgeRef as v where v.refcode=VchWeighBridgeRef.refcode and v.method =2) as adjvchtype "
            TmpStr = TmpStr & " , (select dated from VchWeighBridgeRef as v where v.refcode=VchWeighBridgeRef.refcode and v.method =2) as adjdate "
            TmpStr = TmpStr & " , (select v1 from tran2 where vchcode in(select vchcode from VchWeighBridgeRef as v where v.refcode=VchWeighBridgeRef.refcode and v.method =2))as adjqty "
            TmpStr = TmpStr & " , (select seriescode from tran1 as t where t.vchcode=VchWeighBridgeRef.vchcode) as seriescode  "
            TmpStr = TmpStr & "   from VchWeighBridgeRef where  method=1 and vchtype= " & 43 & ""
            If ReportFilters.Item(0) = "ALL" Then
                TmpStr = TmpStr & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' -1 is appended as the last item of the IN list after the group string.
                TmpStr = TmpStr & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & getGroupNameString(ReportFilters.Item(1), False) & "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' Quotes in the account name are doubled for the SQL literal, and the account
                ' matches by either name or alias.
                TmpStr = TmpStr & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') )"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' TempSelectedAccount is inserted as written into the IN list, so it must already
                ' hold comma-separated party codes.
                TmpStr = TmpStr & "  and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            ' "--All Series--" adds no series condition; any other name is turned into its series
            ' code for voucher type 43.
            If ReportFilters.Item(5) = "--All Series--" Then
                TmpStr = TmpStr & " "
            Else
                TmpStr = TmpStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 43) & "  "
            End If
            ' Both ends of the date range are inclusive.
            TmpStr = TmpStr & " and dated >= " & SDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & SDate(CDate(ReportFilters.Item(4)), 0, False) & " "
            TmpStr = TmpStr & "  order by dated"

            m_rs = SqlQuery.RunSqlQueryReturn(TmpStr, 1)

            ' The count check also guards the progress division below against a zero RecordCount.
            If m_rs.RecordCount > 0 Then
                ' Starting at 1 makes the last row reach exactly 100; with 4 rows the bar shows
                ' 25, 50, 75 and then 100.
                ProgPercent = 1
                While m_rs.EOF <> True
                    ' Checked once per row, so a stop takes effect only between rows and keeps the
                    ' rows already added.
                    If AppGlobals.reportAbort = True Then Exit While
                    PrgressBar.Value = (ProgPercent / m_rs.RecordCount) * 100
                    ProgPercent = ProgPercent + 1

                    ' All thirteen cells are cleared because most are filled only when their field
                    ' is not null, so a null must not show the previous row's value.
                    ReportRow(0) = ""
                    ReportRow(1) = ""
                    ReportRow(2) = ""
                    ReportRow(3) = ""
                    ReportRow(4) = ""
                    ReportRow(5) = ""
                    ReportRow(6) = ""
                    ReportRow(7) = ""
                    ReportRow(8) = ""
                    ReportRow(9) = ""
                    ReportRow(10) = ""
                    ReportRow(11) = ""
                    ReportRow(12) = ""
                    vNetAmount = 0
                    vAdjAmount = 0


                    ' "Pending Only" keeps a row only when adjdate, adjvchno and adjqty are all
                    ' null, which means no adjusting entry was found; any other value keeps every
                    ' row.
                    If ReportFilters.Item(9) = "Pending Only" Then
                        If IsDBNull(m_rs.Fields("adjdate").Value) And IsDBNull(m_rs.Fields("adjvchno").Value) And IsDBNull(m_rs.Fields("adjqty").Value) Then
                            mFlag1 = True
                        Else
                            mFlag1 = False
                        End If
                    Else
                        mFlag1 = True
                    End If

                    If mFlag1 = True Then
                        ReportRow(0) = Format(CDate(m_rs.Fields("dated").Value), "dd-MM-yyyy")
                        ReportRow(1) = Trim(m_rs.Fields("vchno").Value)
                        mIndex = 2
                        If IsDBNull(m_rs.Fields("party_name").Value) = False Then ReportRow(mIndex) = m_rs.Fields("party_name").Value
                        mIndex = mIndex + 1
                        If IsDBNull(m_rs.Fields("item_name").Value) = False Then ReportRow(mIndex) = m_rs.Fields("item_name").Value
                        mIndex = mIndex + 1

                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(m_rs.Fields("grossqty").Value) = False Then ReportRow(mIndex) = ConvDBNull2Val(m_rs.Fields("grossqty").Value, 2)
                            ' A blank footer cell is first set to 0. A value is then added only
                            ' when this row's cell has text; for example, a footer of 10.50 with a
                            ' gross of 2.25 becomes 12.75.
                            If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
                            If Len(Trim(ReportRow(mIndex))) > 0 Then Throw_Total_Footer(mIndex) = ConvDBNull2Val(CDbl(Throw_Total_Footer(mIndex)) + CDbl(ReportRow(mIndex)), 2)
                            mIndex = mIndex + 1

                            If IsDBNull(m_rs.Fields("tareqty").Value) = False Then ReportRow(mIndex) = ConvDBNull2Val(m_rs.Fields("tareqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
                            If Len(Trim(ReportRow(mIndex))) > 0 Then Throw_Total_Footer(mIndex) = ConvDBNull2Val(CDbl(Throw_Total_Footer(mIndex)) + CDbl(ReportRow(mIndex)), 2)
                            mIndex = mIndex + 1
                        End If

                        ' Net quantity is always written and totalled; a null value shows and adds
                        ' as 0.
                        If IsDBNull(m_rs.Fields("netqty").Value) = False Then vNetAmount = ConvDBNull2Val(m_rs.Fields("netqty").Value, 2)
                        ReportRow(mIndex) = ConvDBNull2Val(vNetAmount, 2)
                        If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
                        Throw_Total_Footer(mIndex) = ConvDBNull2Val(Throw_Total_Footer(mIndex) + vNetAmount, 2)
                        mIndex = mIndex + 1
                        ' mIndex moves on even when the unit is null, which keeps the later cells
                        ' under their columns.
                        If IsDBNull(m_rs.Fields("unit").Value) = False Then ReportRow(mIndex) = m_rs.Fields("unit").Value

                        mIndex = mIndex + 1

                        If ReportFilters.Item(8) = "Y" Then

                            If IsDBNull(m_rs.Fields("adjdate").Value) = False Then ReportRow(mIndex) = Format(CDate(m_rs.Fields("adjdate").Value), "dd-MM-yyyy")
                            mIndex = mIndex + 1
                            If IsDBNull(m_rs.Fields("adjvchno").Value) = False Then ReportRow(mIndex) = Trim(m_rs.Fields("adjvchno").Value)
                            mIndex = mIndex + 1
                            ' The adjustment voucher type code is shown by its short name.
                            If IsDBNull(m_rs.Fields("adjvchtype").Value) = False Then ReportRow(mIndex) = MasterData.Vchtype2ShortName(m_rs.Fields("adjvchtype").Value)
                            mIndex = mIndex + 1
                            ' vAdjAmount stays 0 when adjqty is null, and that cell is left blank.
                            If IsDBNull(m_rs.Fields("adjqty").Value) = False Then
                                vAdjAmount = ConvDBNull2Val(m_rs.Fields("adjqty").Value, 2)
                                ReportRow(mIndex) = ConvDBNull2Val(vAdjAmount, 2)
                                If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
                                Throw_Total_Footer(mIndex) = ConvDBNull2Val(Throw_Total_Footer(mIndex) + vAdjAmount, 2)
                            Else
                                ReportRow(mIndex) = ""
                            End If
                            mIndex = mIndex + 1

                            ' Pending is net minus adjusted, and only when an adjustment quantity
                            ' exists; for example, net 1500 with 1200 adjusted gives 300, which is
                            ' added to the pending total.
                            If IsDBNull(m_rs.Fields("adjqty").Value) = False Then
                                ReportRow(mIndex) = ConvDBNull2Val(vNetAmount - vAdjAmount, 2)
                                If Len(Trim(Throw_Total_Footer(mIndex))) = 0 Then Throw_Total_Footer(mIndex) = 0
                                Throw_Total_Footer(mIndex) = ConvDBNull2Val(CDbl(Throw_Total_Footer(mIndex)) + CDbl(ReportRow(mIndex)), 2)
                            Else
                                ReportRow(mIndex) = ""
                            End If
                            mIndex = mIndex + 1

                        End If
                        lvitem = New System.Windows.Forms.ListViewItem(ReportRow)
                        ' Two tag formats are stored. Rows with all four adjustment fields carry
                        ' "WeighBridgeInlist_OnEnter;" followed by the date range, party code and
                        ' refcode. Other rows carry vchcode, vchtype and seriescode. Each field is
                        ' followed by ";".
                        If (IsDBNull(m_rs.Fields("adjdate").Value) = False And IsDBNull(m_rs.Fields("adjvchno").Value) = False And IsDBNull(m_rs.Fields("adjvchtype").Value) = False And IsDBNull(m_rs.Fields("adjqty").Value) = False) Then
                            lvitem.Tag = "WeighBridgeInlist_OnEnter;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & m_rs.Fields("partycode").Value & ";" & m_rs.Fields("refcode").Value & ";"
                        Else
                            lvitem.Tag = m_rs.Fields("Vchcode").Value & ";" & m_rs.Fields("vchtype").Value & ";" & m_rs.Fields("SeriesCode").Value & ";"
                        End If
                        MastList.Items.Add(lvitem)
                    End If
                    ' MoveNext runs for skipped rows too, so the pending filter cannot stall the
                    ' loop.
                    m_rs.MoveNext()
                End While
            End If
            m_rs.Close()
        End If

        ' Runs after both paths, leaving the abort flag raised and the progress bar hidden once
        ' the call ends.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
