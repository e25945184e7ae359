Imports ADODB
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing


Partial Public Class ReportTransactionList
    Sub LoadWeighBridgeList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is checked and a load has already started, this call only stops it. The row
        ' loop checks reportAbort before each row and exits.
        If RefreshReport.Checked = True And ReportReload = True Then
            gblReportTransaction.tmpentercnt = True
            gblReportTransaction.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting this marks a load as running, so the next call with refresh checked aborts
            ' the load instead of reloading.
            ReportReload = True
            LableHading.Text = "List of Weighing Bridge Vouchers"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Add("Date", 90, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            Dim RS As New ADODB.Recordset
            Dim Str(8) As String
            Dim Linelst As ListViewItem
            Dim FltrStr As String


            ' If tag series groups are enabled but no group row is found, the series filter below
            ' reads "seriescode in (-1)".
            Dim tmpTagSeriesGrptuple As String = -1
            If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim Rs1 As New ADODB.Recordset
                Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Dim Sqlstr As String
                Sqlstr = "select top 1 p1 from master1  where mastertype=51 and code =" & CurrentCompany.GeneralDetails.TagSeriesGroup & " "
                Rs1 = objLRMS.RunSqlQueryReturn(Sqlstr, 1)
                If Rs1.RecordCount > 0 Then
                    ' p1 is spliced unquoted into an IN list, so it must hold comma-separated
                    ' series codes.
                    tmpTagSeriesGrptuple = Rs1.Fields("p1").Value
                End If
            End If

            FltrStr = "  select * from( select mastercode1, dated , vchno , v1  as qty, vchcode ,SeriesCode, vchtype, srno "
            ' Items 3 and 4 are column names spliced into the SQL. They choose which master1
            ' column is shown as the party and item name.
            FltrStr = FltrStr & " , (select " & ReportFilters.Item(3) & " from master1 where code =tran2.v80) as partyName , (select v40 from tran1 where vchcode = tran2.vchcode) as approval "
            FltrStr = FltrStr & " , (select name from master1 where code in (tran2.mastercode2)) as MC"
            FltrStr = FltrStr & " , (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itmname "
            FltrStr = FltrStr & " , (Select Name from master1 as m  where m.code=tran2.v4) as unit "
            FltrStr = FltrStr & "   from tran2 where vchtype = 43 and trantype = 1 "
            ' With Item(6) "N", only vouchers whose tran1 v40 is non-zero are kept. A v40 of 0 is
            ' what marks a row maroon below.
            If ReportFilters.Item(6) = "N" Then
                FltrStr = FltrStr & " and vchcode in (select vchcode from tran1 where  V40 <>0 and vchtype = " & 43 & ")"
            End If

            If ReportFilters.Item(0) = "--All Series--" Then
                If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                    FltrStr = FltrStr & " and seriescode in (" & tmpTagSeriesGrptuple & ") "
                End If
            Else
                FltrStr = FltrStr & " and seriescode = " & objMaster.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 43) & "  "
            End If
            FltrStr = FltrStr & " and dated >= " & CnvDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & CnvDate(CDate(ReportFilters.Item(2)), 0, False) & " "

            ' Item(5) "Y" adds one row per voucher from tran1, with qty 0 and srno 0. The column
            ' order must match the first select. Column names come from the first select, so
            ' itemName here is still read as itmname.
            If ReportFilters.Item(5) = "Y" Then
                FltrStr = FltrStr & "  union all "
                FltrStr = FltrStr & " select 0 as mastercode1 ,dated  , vchno , 0 as qty ,vchcode ,SeriesCode ,vchtype,0 as srno, "
                FltrStr = FltrStr & " (select name from master1 where code=tran1.v1) as partyName, v40 as approval ,  "
                FltrStr = FltrStr & " (select name from master1 where code=tran1.v2) as MC, "
                FltrStr = FltrStr & " '' as itemName ,'' as unit "
                FltrStr = FltrStr & " from tran1 where vchtype = 43 "
                If ReportFilters.Item(6) = "N" Then
                    FltrStr = FltrStr & " and (v40 <> 0 or approvalstatus=0) "
                End If
                If ReportFilters.Item(0) = "--All Series--" Then
                    If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                        FltrStr = FltrStr & " and seriescode in (" & tmpTagSeriesGrptuple & ") "
                    End If
                Else
                    FltrStr = FltrStr & " and seriescode = " & objMaster.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 43) & "  "
                End If
                FltrStr = FltrStr & " and dated >= " & CnvDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & CnvDate(CDate(ReportFilters.Item(2)), 0, False) & " "
            End If


            ' The union is wrapped in a derived table so the order by sorts both parts together. A
            ' voucher's srno 0 row then sorts before its detail lines that have a higher srno.
            FltrStr = FltrStr & " ) as v order by dated,vchno,vchcode,srno "

            RS = objLRMS.RunSqlQueryReturn(FltrStr, 1)
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

            If gblReportTransaction.Comp_CompanyDateType = BS_DATE Then
                Lbl_Header5.Text = "From : " & CnvAdDateToBsDate(ReportFilters.Item(1)) & " To : " & CnvAdDateToBsDate(ReportFilters.Item(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            PROGESS_COUNT = 1

            While RS.EOF <> True
                If gblReportTransaction.reportAbort = True Then Exit Sub
                ' Row 3 of 8 gives 37.5, which is stored as 38 in the integer Value. The last row
                ' gives 100.
                PrgressBar.Value = (PROGESS_COUNT / RS.RecordCount) * 100
                PROGESS_COUNT = PROGESS_COUNT + 1
                Str(0) = ""
                Str(1) = ""
                Str(2) = ""
                Str(3) = ""
                Str(4) = "0"
                Str(5) = ""
                Str(6) = ""
                Str(0) = Format(CDate(RS.Fields("dated").Value), "dd-MM-yyyy")
                Str(1) = Trim(RS.Fields("vchno").Value)
                If IsDBNull(RS.Fields("partyName").Value) = False Then Str(2) = RS.Fields("partyName").Value
                If IsDBNull(RS.Fields("itmname").Value) = False Then Str(3) = RS.Fields("itmname").Value
                If IsDBNull(RS.Fields("qty").Value) = False Then Str(4) = myProperFormat(RS.Fields("qty").Value, 2)
                ' An empty footer total is treated as 0 before adding. Header rows add 0.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = myProperFormat(CDbl(Throw_Total_Footer(4)) + CDbl(Str(4)), 2)
                If IsDBNull(RS.Fields("unit").Value) = False Then Str(5) = RS.Fields("unit").Value
                Linelst = New ListViewItem(Str)
                ' The tag is "vchcode;vchtype;seriescode;" and anything reading it must split on
                ' ";".
                Linelst.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("vchtype").Value & ";" & RS.Fields("seriescode").Value & ";"
                If ReportFilters.Item(6) = "Y" And RS.Fields("approval").Value = 0 Then
                    Linelst.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(Linelst)
                RS.MoveNext()
            End While
            gblReportTransaction.tmpentercnt = True
            ' The flag is set on normal completion too, so a later refresh starts a new load
            ' rather than aborting.
            gblReportTransaction.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

    Sub LoadUnassemble(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim p As Integer

        If RefreshReport.Checked = True And ReportReload = True Then
            gblReportTransaction.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            MastList.Columns.Clear()
            MastList.Refresh()
            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            LableHading.Text = "List of Production Decompose Vouncher"

            ' In this report Item(5) is the approval switch and Item(4) the price switch, not
            ' Items 6 and 5 as in the weighbridge list.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("", 15, HorizontalAlignment.Center)
            End If
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Location", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty Consumed", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 90, HorizontalAlignment.Left)
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty Generated", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 90, HorizontalAlignment.Left)
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(5) = "Y" Then
                Lbl_Footer3.Text = " * Unapproved Vouchers"
                Lbl_Footer3.ForeColor = Color.Maroon
            End If

            Dim Linelst As ListViewItem
            ' There are 13 slots, which is the widest row: marker, five voucher and item columns,
            ' and four consumed and four generated columns.
            Dim Str(12) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim FltrStr As String
            FltrStr = "select  dated,seriescode,vchtype ,vchcode , vchno ,(select name from master1 where code =Tran2.mastercode2  ) as mc ,"
            FltrStr = FltrStr & " srno ,(select " & ReportFilters.Item(3) & " from master1 where code =tran2.Mastercode1) as itmname ,"
            FltrStr = FltrStr & " v145 as qty , (select name from master1 where code = tran2.v4) as unit  ,v151 as amt , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus  "
            ' No tag-series-group filter is applied here, so "--All Series--" leaves the series
            ' unrestricted.
            FltrStr = FltrStr & " from tran2 where vchtype=7 and trantype=1 and dated >= " & CnvDate(ReportFilters.Item(1), 0, False) & " and dated <= " & CnvDate(ReportFilters.Item(2), 0, False) & " "
            If ReportFilters.Item(5) = "N" Then
                ' This keeps vouchers with a non-zero v40 or an approvalstatus of 0.
                FltrStr = FltrStr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 7 & " )  "
            End If
            If ReportFilters.Item(0) = "--All Series--" Then
            Else
                FltrStr = FltrStr & " and seriescode = " & objMaster.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 7) & "  "
            End If
            FltrStr = FltrStr & " order by dated,vchno,vchcode,srno"

            Dim rs As New Recordset
            rs = objLRMS.RunSqlQueryReturn(FltrStr, 1)
            MastList.Items.Clear()
            Dim oldmastervch As Long

            ' The sentinel makes the first row always show date, number and location, as long as
            ' no vchcode equals it.
            oldmastervch = -999999
            p = 0
            PROGESS_COUNT = 1
            While rs.EOF <> True
                If gblReportTransaction.reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = (PROGESS_COUNT / rs.RecordCount) * 100
                PROGESS_COUNT = PROGESS_COUNT + 1

                For q As Integer = 0 To 12
                    Str(q) = ""
                Next

                p = 0
                If ReportFilters.Item(5) = "Y" Then
                    If rs.Fields("approvalstatus").Value = 0 Then Str(p) = "*"
                    p = p + 1
                End If

                ' Date, number and location are shown only on a voucher's first line. The lines of
                ' one voucher are adjacent because vchcode follows dated and vchno in the order
                ' by.
                If oldmastervch <> rs.Fields("vchcode").Value Then
                    Str(p) = rs.Fields("dated").Value
                    p = p + 1
                    Str(p) = Trim(rs.Fields("vchno").Value)
                    p = p + 1
                    Str(p) = rs.Fields("mc").Value
                    p = p + 1
                Else
                    Str(p) = ""
                    p = p + 1
                    Str(p) = ""
                    p = p + 1
                    Str(p) = ""
                    p = p + 1
                End If
                oldmastervch = rs.Fields("vchcode").Value

                Str(p) = rs.Fields("itmname").Value
                p = p + 1
                ' Lines with srno 1000 or above are consumed items and are shown in the consumed
                ' columns with their quantity sign flipped. Lines below 1000 are generated items.
                ' For example, a qty of -5 with amt 250 shows as 5 with a price of 50.
                If rs.Fields("srno").Value >= 1000 Then
                    Str(p) = myProperFormat(rs.Fields("qty").Value * (-1), 2)
                    p = p + 1
                    Str(p) = rs.Fields("unit").Value
                    p = p + 1
                    If ReportFilters.Item(4) = "Y" Then
                        Str(p) = myProperFormat((rs.Fields("amt").Value / (rs.Fields("qty").Value * (-1))), 2)
                        p = p + 1
                        Str(p) = myProperFormat(rs.Fields("amt").Value, 2)
                    End If
                ElseIf rs.Fields("srno").Value < 1000 Then
                    If ReportFilters.Item(4) = "Y" Then
                        ' This skips the consumed columns so the value lands under "Qty
                        ' Generated". With the marker column and prices shown, p moves from 5 to
                        ' 9. These offsets must match the columns added above.
                        p = p + 4
                    Else
                        p = p + 2
                    End If
                    Str(p) = myProperFormat(rs.Fields("qty").Value, 2)
                    p = p + 1
                    Str(p) = rs.Fields("unit").Value
                    p = p + 1
                    If ReportFilters.Item(4) = "Y" Then
                        Str(p) = myProperFormat((rs.Fields("amt").Value / rs.Fields("qty").Value), 2)
                        p = p + 1
                        Str(p) = myProperFormat(rs.Fields("amt").Value, 2)
                    End If
                End If

                Linelst = New ListViewItem(Str)
                Linelst.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"
                If ReportFilters.Item(5) = "Y" And rs.Fields("approvalstatus").Value = 0 Then
                    Linelst.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(Linelst)
                rs.MoveNext()
            End While
            gblReportTransaction.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
