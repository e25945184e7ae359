' Builds a sale analysis for one item across every party in an account group and shows it in a
' ListView, one row per party. It first sets the header labels and a column layout chosen by
' entries of ReportFilters. It then asks tran1 and master1 for the group's parties and runs one
' aggregate query per party over tran2 and gstsummary for the chosen item and period. Each party's
' figures go into a 14-slot string array in the same order the columns were added, and running
' totals for the summed columns build up as text in Throw_Total_Footer at the same indexes. The
' ByRef ReportReload flag and the AppGlobals reportAbort and tmpentercnt flags tie each run to the
' caller, and reportAbort stops the party loop at the next party.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the account group name and 1 the item name. 2 is the
    ''' "Y"/"N" material-centre flag and 3 the centre name. 4 and 5 are the from and to dates, and 6
    ''' is the mode, one of four fixed strings. 7 is the master1 column expression used as the party
    ''' name. 8, 9, 11, 12 and 15 switch on the address, GSTIN, GST, voucher-count and amount
    ''' columns. 10 = "Y" lists every party. 13 and 14 are only copied into the row tag. Any other
    ''' mode value adds no figure columns and writes no figure cells.
    ''' </summary>
    Sub loadOneItem_GroupParties(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                            ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                            ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared below with AppGlobals.Comp_CompanyDateType to pick how the From and To dates
        ' are printed in the header.
        Const BSDate As String = CompanyDateTypeAD
        Dim tmpcnt As Long
        ' A call made while ReportReload is already True and refresh is ticked does not rebuild
        ' anything. It sets reportAbort, which the party loop below tests before each party, and
        ' tmpentercnt. It then hides the progress bar and processes pending messages before
        ' returning.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so setting it here makes the next call with RefreshReport ticked
        ' take the early exit above instead of reloading.
        ReportReload = True
        LableHading.Text = "One Item - Group Of Parties Sale Analysis"
        ' Rows and columns are both cleared because the column set depends on the filters and may
        ' differ from the previous run. The cells written later assume the columns start at index
        ' 0.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' This runs before the header texts below are assigned, so those assignments are what
        ' remain. Lbl_Header4 is set only when the material-centre flag is "Y"; otherwise it keeps
        ' whatever this call left in it.
        SaleAnalysis_FillEmptyHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Account Group  : " & ReportFilters.Item(0)
        Lbl_Header3.Text = "Item Name  : " & ReportFilters.Item(1)
        If ReportFilters.Item(2) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters.Item(3)
        End If
        ' Both branches run CDate on ReportFilters(4) and (5), so a value that cannot be read as a
        ' date raises here, before any query runs.
        If AppGlobals.Comp_CompanyDateType = BSDATE Then
            Lbl_Header5.Text = "From : " & ConvertDate(CDate(ReportFilters.Item(4))) & " To : " & ConvertDate(CDate(ReportFilters.Item(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If
        ' The column order set here must match the order cells are written into Textline further
        ' down: name, optional GSTIN, quantities, amounts with average price, GST, then voucher
        ' counts. The name column narrows from 330 to 240 when the address shares it.
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
        End If
        ' The mode in ReportFilters(6) picks the quantity columns. Sales And Sales Return gets
        ' three (sale, return, net), and each of the other known modes gets one.
        If ReportFilters.Item(6) = "Net Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(6) = "Sales Only" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Every amount group ends with Avg Price. That cell is filled per row but never added to
        ' Throw_Total_Footer, so only the amount columns collect totals.
        If ReportFilters.Item(15) = "Y" Then
            If ReportFilters.Item(6) = "Net Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If


        ' The GST columns follow the mode. Net Sale gets one combined column, the split mode gets
        ' sale and return side by side, and the single-sided modes get their own side only.
        If ReportFilters.Item(11) = "Y" Then
            If ReportFilters.Item(6) = "Sales Only" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Net Sale" Then
                MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Voucher-count columns are 60 wide, except the single Net Sale count at 100. Counts are
        ' shown per row but never totalled in the footer.
        If ReportFilters.Item(12) = "Y" Then
            If ReportFilters.Item(6) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(6) = "Net Sale" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called only after every column exists, with the fixed key SalesOneItemGroupofParties, so
        ' whatever it applies sees the final column set.
        LoadColSetup("SalesOneItemGroupofParties", MastList)


        ' The array has fourteen slots, 0 to 13. The widest layout is name, GSTIN, three
        ' quantities, four amount columns, two GST columns and two count columns, which is 13
        ' cells, so slot 13 is never written.
        Dim Textline(13) As String
        ' The party list is each distinct tran1.v1 that appears on a type 9 or type 3 voucher and
        ' is a mastertype 2 code under the chosen group. Its name comes from the column given in
        ' ReportFilters(7). The list is not limited by date, item or material centre, so a party
        ' can come back with all-zero figures.
        Dim TmpQuery1 As String = "select v1,pname,adress,gstin from (select v1,(select " & ReportFilters(7) & " from master1 where code in (tran1.v1)) as pname,"
        ' The address is T2 to T5 joined by single spaces. The Acc_Model screen tag uses the &
        ' operator and any other tag uses concat(), because these are the concatenation forms of
        ' different SQL dialects.
        If ScreenTag = "Acc_Model" Then

            TmpQuery1 &= "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code in (tran1.v1)) as adress,"

        Else

            TmpQuery1 &= "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code in (tran1.v1)) as adress,"

        End If
        ' T10 comes back as gstin and is what the GSTIN column shows for each party.
        TmpQuery1 &= "(select T10 from master1 where code in (tran1.v1)) as gstin"

        ' MasterName2Code turns the group name into codes, which are placed straight into the IN
        ' list. Grouping by v1 gives one row per party, and the outer select sorts the parties by
        ' name.
        TmpQuery1 &= " from tran1 where vchtype in (9,3) and v1 in (select code from master1 where mastertype=2 and " & _
                    " parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(0), 1) & "))" & _
                    "  group by v1) as v order by pname"
        Dim AccGrpRS As Recordset = New Recordset
        ' The Recordset made with New is replaced at once by the one RunSqlQueryReturn returns.
        AccGrpRS = AppGlobals.RunSqlQueryReturn(TmpQuery1, 1)
        tmpcnt = 1
        Dim Salevch As Double
        Dim srtnvch As Double
        Dim saleqty As Double
        Dim srtnqty As Double
        Dim nettsaleqty As Double
        Dim saleamt As Double
        Dim srtnamt As Double
        Dim nettsaleamt As Double
        Dim salegstamt As Double
        Dim srtngstamt As Double
        Dim ColumnIndex As Integer
        Dim SaleExists As String
        Dim avgprice As Double
        Dim AccGrpListitm As ListViewItem
        avgprice = 0
        ' Each pass handles one party in four steps. It resets the figures, builds and runs the
        ' item query, reads the result, then adds one ListView row. The row is always added when
        ' ReportFilters(10) is "Y"; otherwise it is added only when the mode's quantity is
        ' non-zero.
        Do While Not AccGrpRS.EOF
            ' Tested before each party. Returning here keeps the rows already added and skips the
            ' flag and progress-bar updates at the end of the method.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' The bar shows the share of parties reached so far. tmpcnt starts at 1, so with 4
            ' parties it reads 25, 50, 75 and 100. An empty party list never enters the loop, so
            ' RecordCount is never 0 here. The Double result is converted to the Integer Value
            ' property on assignment.
            PrgressBar.Value = (tmpcnt / AccGrpRS.RecordCount) * 100
            tmpcnt = tmpcnt + 1
            ' Every figure is reset for each party because the result loop below only assigns
            ' fields that are not DBNull. Without the reset, a party with no matching lines would
            ' show the previous party's numbers.
            Salevch = 0
            srtnvch = 0
            saleqty = 0
            srtnqty = 0
            nettsaleqty = 0
            saleamt = 0
            srtnamt = 0
            nettsaleamt = 0
            salegstamt = 0
            srtngstamt = 0
            ' ColumnIndex restarts at 0 so each row's cells line up with the columns added above.
            ColumnIndex = 0
            avgprice = 0
            Dim AccGrpTranQuery As String = ""
            ' One query per party returns every figure as a scalar subquery next to DISTINCT
            ' mastercode1. The outer tran2 lines are limited to the item, the period and, when
            ' set, the material centre. If the item has no such lines, no row comes back and every
            ' figure stays 0.
            AccGrpTranQuery = "select DISTINCT mastercode1 "
            ' The sale voucher count is the number of distinct type 9 vchcode values in tran2 for
            ' the item whose tran1 header belongs to this party and falls in the inclusive date
            ' range. For example, two lines of the item on one invoice plus one line on another
            ' invoice count as 2.
            AccGrpTranQuery &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode " & _
                    " FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (9) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " ) "
            ' The material-centre filter is added after the tran1 subquery closes, so it limits
            ' the tran2 lines, not the voucher header. Each subquery is closed only in the "Y" or
            ' "N" branch, so ReportFilters(2) must hold one of these two values for the SQL to be
            ' complete.
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as m ) as salevch"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as m) as salevch"
            End If

            ' The same count is made for type 3 vouchers. The alias v belongs only to this derived
            ' table and does not clash with the party query's v.
            AccGrpTranQuery &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode " & _
                    " FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (3)  "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " ) "
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as v ) as srtnvch"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as v) as srtnvch"
            End If

            ' Sale quantity is sum(v145) over trantype 1 lines of type 9 vouchers for this party
            ' and item. Any sign the sum carries is removed when it is read back below.
            AccGrpTranQuery &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (9)  "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as saleqty"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as saleqty"
            End If

            ' Return quantity has the same shape as the sale quantity, limited to type 3 vouchers.
            AccGrpTranQuery &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (3) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " ) "
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as srtnqty"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as srtnqty"
            End If

            ' Net quantity adds v145 over both voucher types in one sum, so it is the signed total
            ' of sale and return lines, not saleqty minus srtnqty worked out in code. For example,
            ' sale lines adding to -10 and return lines adding to +3 give -7, which is shown as 7.
            AccGrpTranQuery &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (9,3) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as nettsaleqty"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as nettsaleqty"
            End If

            ' Sale amount is sum(v3) over the same lines as saleqty. Unlike the quantities, its
            ' sign is kept as returned.
            AccGrpTranQuery &= ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (9) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as saleamt"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as saleamt"
            End If

            ' Return amount is built the same way on type 3 vouchers. The Net amount shown later
            ' is saleamt minus srtnamt, worked out in code.
            AccGrpTranQuery &= ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                    " and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                    " and  vchtype in (3) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as srtnamt"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as srtnamt"
            End If


            AccGrpTranQuery &= ",(select sum(actualamt) FROM gstsummary as g where g.partycode=t.v80" & _
                               " and mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                               " and  vchtype in (9,3) "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")) as nettsaleamt"
            ElseIf ReportFilters.Item(2) = "N" Then
                AccGrpTranQuery &= ") as nettsaleamt"
            End If

            ' Sale GST adds the IGST, SGST and CGST columns of gstsummary for the item on this
            ' party's type 9 vouchers in the period, then multiplies by -1. Both GST figures match
            ' the item on itemcode rather than mastercode1 and are not limited by material centre.
            AccGrpTranQuery &= ",(select sum(igstamt + sgstamt + cgstamt) * -1  from gstsummary" & _
                               " where  itemcode in ( " & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                               " and   vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                               " and vchtype = 9 "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"

            AccGrpTranQuery &= ") as salegstamt"


            ' Return GST is the same sum on type 3 vouchers, without the sign change. For example,
            ' sale GST summing to -180 becomes 180, and with 18 on returns the Net Sale GST cell
            ' shows 162.
            AccGrpTranQuery &= ",(select sum(igstamt + sgstamt + cgstamt)  from gstsummary" & _
                               " where  itemcode in ( " & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                               " and   vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & AccGrpRS.Fields("v1").Value & ")" & _
                               " and vchtype = 3 "
            AccGrpTranQuery &= " and dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            AccGrpTranQuery &= " )"

            AccGrpTranQuery &= ") as srtngstamt"


            ' The outer rows are trantype 1 lines of the item on type 9 or type 3 vouchers in the
            ' period, for any party. They only decide whether the scalar figures come back at all
            ' and on how many rows.
            AccGrpTranQuery &= " FROM tran2 as t " & _
                               " WHERE t.mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 6) & ")" & _
                               " and t.trantype=1 and t.vchtype in (9,3) " & _
                    " "
            AccGrpTranQuery &= " and t.dated >= " & SqlDate(CDate(ReportFilters.Item(4)), 0, False) & "  and t.dated <= " & SqlDate(CDate(ReportFilters.Item(5)), 0, False)
            If ReportFilters.Item(2) = "Y" Then
                AccGrpTranQuery &= " and t.mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11) & ")"
            End If

            Dim StkItmRs As Recordset = New Recordset
            StkItmRs = AppGlobals.RunSqlQueryReturn(AccGrpTranQuery, 1)

            ' Most figures do not depend on the outer row, so each further row rewrites the
            ' variables with the same values. A DBNull field, which SUM gives when no line
            ' matches, leaves that figure at 0.
            Do While Not StkItmRs.EOF

                If IsDBNull(StkItmRs.Fields("salevch").Value) = False Then
                    Salevch = StkItmRs.Fields("salevch").Value

                End If
                If IsDBNull(StkItmRs.Fields("srtnvch").Value) = False Then
                    srtnvch = StkItmRs.Fields("srtnvch").Value

                End If
                ' Quantities are stored as magnitudes, so a sum of -12.5 is kept as 12.5. The
                ' quantity columns, their totals and the average-price divisors are therefore
                ' never negative.
                If IsDBNull(StkItmRs.Fields("saleqty").Value) = False Then
                    If StkItmRs.Fields("saleqty").Value < 0 Then
                        saleqty = StkItmRs.Fields("saleqty").Value * -1
                    Else
                        saleqty = StkItmRs.Fields("saleqty").Value
                    End If
                End If
                If IsDBNull(StkItmRs.Fields("srtnqty").Value) = False Then
                    If StkItmRs.Fields("srtnqty").Value < 0 Then
                        srtnqty = StkItmRs.Fields("srtnqty").Value * -1
                    Else
                        srtnqty = StkItmRs.Fields("srtnqty").Value
                    End If
                End If

                If IsDBNull(StkItmRs.Fields("nettsaleqty").Value) = False Then
                    If StkItmRs.Fields("nettsaleqty").Value < 0 Then
                        nettsaleqty = StkItmRs.Fields("nettsaleqty").Value * -1
                    Else
                        nettsaleqty = StkItmRs.Fields("nettsaleqty").Value
                    End If
                End If


                ' Amounts and GST figures are taken as returned, with no sign change.
                If IsDBNull(StkItmRs.Fields("saleamt").Value) = False Then
                    saleamt = StkItmRs.Fields("saleamt").Value
                End If
                If IsDBNull(StkItmRs.Fields("srtnamt").Value) = False Then
                    srtnamt = StkItmRs.Fields("srtnamt").Value
                End If
                If IsDBNull(StkItmRs.Fields("nettsaleamt").Value) = False Then
                    nettsaleamt = StkItmRs.Fields("nettsaleamt").Value

                End If

                If IsDBNull(StkItmRs.Fields("salegstamt").Value) = False Then
                    salegstamt = StkItmRs.Fields("salegstamt").Value
                End If
                If IsDBNull(StkItmRs.Fields("srtngstamt").Value) = False Then
                    srtngstamt = StkItmRs.Fields("srtngstamt").Value
                End If
                StkItmRs.MoveNext()
            Loop


            ' Every slot is reset before filling, so none of the 14 entries handed to ListViewItem
            ' keeps text from the previous party.
            Textline(0) = ""
            Textline(1) = ""
            Textline(2) = ""
            Textline(3) = ""
            Textline(4) = ""

            Textline(5) = ""
            Textline(6) = ""
            Textline(7) = ""
            Textline(8) = ""
            Textline(9) = ""

            Textline(10) = ""
            Textline(11) = ""
            Textline(12) = ""
            Textline(13) = ""

            ' With ReportFilters(10) = "Y" every party in the list gets a row, even one whose
            ' figures are all zero.
            If ReportFilters.Item(10) = "Y" Then
                ' When the address is shown, the name and address share the first cell, separated
                ' by ";".
                If ReportFilters.Item(8) = "Y" Then
                    Textline(ColumnIndex) = AccGrpRS.Fields("pname").Value & ";" & AccGrpRS.Fields("adress").Value
                    ColumnIndex += 1
                Else
                    Textline(ColumnIndex) = AccGrpRS.Fields("pname").Value
                    ColumnIndex += 1
                End If
                If ReportFilters.Item(9) = "Y" Then
                    Textline(ColumnIndex) = AccGrpRS.Fields("gstin").Value
                    ColumnIndex += 1
                End If
                If ReportFilters.Item(6) = "Net Sale" Then
                    Textline(ColumnIndex) = FormatNum(nettsaleqty, 2)
                    ' Throw_Total_Footer(i) holds the running total of column i as formatted text.
                    ' A blank slot is first set to 0 so that CDbl can read it. The value is then
                    ' added and formatted again, so a slot holding FormatNum of 125 becomes
                    ' FormatNum of 155 after a party with 30.
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If

                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + nettsaleqty, 2)
                    ColumnIndex += 1
                ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                    Textline(ColumnIndex) = FormatNum(saleqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If
                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleqty, 2)
                    ColumnIndex += 1
                    Textline(ColumnIndex) = FormatNum(srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If
                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnqty, 2)
                    ColumnIndex += 1
                    Textline(ColumnIndex) = FormatNum(nettsaleqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If
                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + nettsaleqty, 2)
                    ColumnIndex += 1
                ElseIf ReportFilters.Item(6) = "Sales Only" Then
                    Textline(ColumnIndex) = FormatNum(saleqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If
                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleqty, 2)
                    ColumnIndex += 1
                ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                    Textline(ColumnIndex) = FormatNum(srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                        Throw_Total_Footer(ColumnIndex) = 0
                    End If
                    Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnqty, 2)
                    ColumnIndex += 1
                End If

                If ReportFilters.Item(15) = "Y" Then
                    If ReportFilters.Item(6) = "Net Sale" Then
                        ' The Net Sale amount is saleamt minus srtnamt computed here, not a figure
                        ' read from the query.
                        Textline(ColumnIndex) = FormatNum(saleamt - srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (saleamt - srtnamt), 2)
                        ColumnIndex += 1
                        ' The average price is the amount divided by the quantity of the same mode
                        ' and shown as a magnitude. It is 0 when that quantity is 0, which avoids
                        ' a division by zero. For example, saleamt 1500, srtnamt 300 and
                        ' nettsaleqty 40 give 1200 / 40 = 30.
                        If nettsaleqty <> 0 Then

                            avgprice = (saleamt - srtnamt) / nettsaleqty
                            If avgprice < 0 Then
                                avgprice = avgprice * -1
                            End If
                            Textline(ColumnIndex) = FormatNum(avgprice, 2)
                            ColumnIndex += 1
                        Else
                            ' The zero cell still moves ColumnIndex on, so the cells after it stay
                            ' under their own headers.
                            Textline(ColumnIndex) = FormatNum(0, 2)
                            ColumnIndex += 1
                        End If
                    ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                        Textline(ColumnIndex) = FormatNum(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleamt, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnamt, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(saleamt - srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (saleamt - srtnamt), 2)
                        ColumnIndex += 1

                        If nettsaleqty <> 0 Then
                            avgprice = (saleamt - srtnamt) / nettsaleqty
                            If avgprice < 0 Then
                                avgprice = avgprice * -1
                            End If
                            Textline(ColumnIndex) = FormatNum(avgprice, 2)
                            ColumnIndex += 1
                        Else
                            Textline(ColumnIndex) = FormatNum(0, 2)
                            ColumnIndex += 1
                        End If
                    ElseIf ReportFilters.Item(6) = "Sales Only" Then
                        Textline(ColumnIndex) = FormatNum(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleamt, 2)
                        ColumnIndex += 1
                        ' Sales Only divides the sale amount by saleqty, so 900 over 12 gives 75.
                        If saleqty <> 0 Then
                            avgprice = (saleamt) / saleqty
                            If avgprice < 0 Then
                                avgprice = avgprice * -1
                            End If
                            Textline(ColumnIndex) = FormatNum(avgprice, 2)
                            ColumnIndex += 1
                        Else
                            Textline(ColumnIndex) = FormatNum(0, 2)
                            ColumnIndex += 1
                        End If
                    ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                        Textline(ColumnIndex) = FormatNum(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnamt, 2)
                        ColumnIndex += 1
                        ' Sales Return Only divides the return amount by srtnqty, so 240 over 8
                        ' gives 30.
                        If srtnqty <> 0 Then
                            avgprice = (srtnamt) / srtnqty
                            If avgprice < 0 Then
                                avgprice = avgprice * -1
                            End If
                            Textline(ColumnIndex) = FormatNum(avgprice, 2)
                            ColumnIndex += 1
                        Else
                            Textline(ColumnIndex) = FormatNum(0, 2)
                            ColumnIndex += 1
                        End If
                    End If
                End If

                If ReportFilters.Item(11) = "Y" Then
                    If ReportFilters.Item(6) = "Sales Only" Then
                        Textline(ColumnIndex) = FormatNum(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + salegstamt, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                        Textline(ColumnIndex) = FormatNum(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtngstamt, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                        Textline(ColumnIndex) = FormatNum(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + salegstamt, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtngstamt, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Net Sale" Then
                        ' The Net GST cell subtracts return GST from the sale GST, which the query
                        ' has already sign-flipped, and the difference is also what goes into the
                        ' footer.
                        Textline(ColumnIndex) = FormatNum(salegstamt - srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (salegstamt - srtngstamt), 2)
                        ColumnIndex += 1
                    End If
                End If

                ' Voucher counts go through FormatNum with 2 decimals like the other figures, and
                ' they are not added to Throw_Total_Footer.
                If ReportFilters.Item(12) = "Y" Then
                    If ReportFilters.Item(6) = "Sales Only" Then
                        Textline(ColumnIndex) = FormatNum(Salevch, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                        Textline(ColumnIndex) = FormatNum(srtnvch, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                        Textline(ColumnIndex) = FormatNum(Salevch, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(srtnvch, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Net Sale" Then
                        ' The Net count is sale vouchers minus return vouchers, so 5 and 2 give 3.
                        ' More returns than sales give a negative count.
                        Textline(ColumnIndex) = FormatNum(Salevch - srtnvch, 2)
                        ColumnIndex += 1
                    End If
                End If
                ' The whole 14-entry array is handed over, so unused trailing slots become empty
                ' subitems beyond the visible columns.
                AccGrpListitm = New ListViewItem(Textline)
                ' The tag packs this party's drill-down filters as ";"-separated fields. It holds
                ' the marker OnClickSalesAnalysis, the party name, filters 1 to 6, 11, 13, 14 and
                ' 15, and ends with a ";". Any split of this tag on ";" depends on this order. A
                ' party name containing ";" moves every later field along by one.
                AccGrpListitm.Tag = "OnClickSalesAnalysis;" & AccGrpRS.Fields("pname").Value & ";" & ReportFilters.Item(1) & _
                                    ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & _
                                    ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & _
                                    ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(11) & _
                                     ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & _
                                      ";" & ReportFilters.Item(15) & ";"
                MastList.Items.Add(AccGrpListitm)

            Else
                ' In filtered mode a row is added only when the quantity that matters for the mode
                ' is non-zero. Amounts, GST and counts are not checked, so a party with an amount
                ' but a zero quantity is left out.
                If ReportFilters.Item(6) = "Sales Only" Then
                    ' SaleExists is a String, so the Boolean is stored as its text and turned back
                    ' into a Boolean by the If below.
                    SaleExists = saleqty <> 0
                ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                    SaleExists = srtnqty <> 0
                Else
                    ' Net Sale and the split mode keep a party when either side has a quantity. A
                    ' party whose sales and returns cancel out still appears, with a net quantity
                    ' of 0.
                    SaleExists = saleqty <> 0 Or srtnqty <> 0
                End If
                ' From here the row is built exactly as in the unfiltered branch above. A change
                ' to the column layout has to be made in both copies and in the column setup at
                ' the top.
                If SaleExists Then
                    If ReportFilters.Item(8) = "Y" Then
                        Textline(ColumnIndex) = AccGrpRS.Fields("pname").Value & ";" & AccGrpRS.Fields("adress").Value
                        ColumnIndex += 1
                    Else
                        Textline(ColumnIndex) = AccGrpRS.Fields("pname").Value
                        ColumnIndex += 1
                    End If
                    If ReportFilters.Item(9) = "Y" Then
                        Textline(ColumnIndex) = AccGrpRS.Fields("gstin").Value
                        ColumnIndex += 1
                    End If
                    ' Footer slots are added here only for parties that pass the filter, so the
                    ' totals cover the listed rows only.
                    If ReportFilters.Item(6) = "Net Sale" Then
                        Textline(ColumnIndex) = FormatNum(nettsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If

                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + nettsaleqty, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                        Textline(ColumnIndex) = FormatNum(saleqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleqty, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnqty, 2)
                        ColumnIndex += 1
                        Textline(ColumnIndex) = FormatNum(nettsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + nettsaleqty, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales Only" Then
                        Textline(ColumnIndex) = FormatNum(saleqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleqty, 2)
                        ColumnIndex += 1
                    ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                        Textline(ColumnIndex) = FormatNum(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                            Throw_Total_Footer(ColumnIndex) = 0
                        End If
                        Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnqty, 2)
                        ColumnIndex += 1
                    End If

                    If ReportFilters.Item(15) = "Y" Then
                        If ReportFilters.Item(6) = "Net Sale" Then
                            Textline(ColumnIndex) = FormatNum(saleamt - srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (saleamt - srtnamt), 2)
                            ColumnIndex += 1
                            If nettsaleqty <> 0 Then

                                avgprice = (saleamt - srtnamt) / nettsaleqty
                                If avgprice < 0 Then
                                    avgprice = avgprice * -1
                                End If
                                Textline(ColumnIndex) = FormatNum(avgprice, 2)
                                ColumnIndex += 1
                            Else
                                Textline(ColumnIndex) = FormatNum(0, 2)
                                ColumnIndex += 1
                            End If
                        ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                            Textline(ColumnIndex) = FormatNum(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleamt, 2)
                            ColumnIndex += 1
                            Textline(ColumnIndex) = FormatNum(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnamt, 2)
                            ColumnIndex += 1
                            Textline(ColumnIndex) = FormatNum(saleamt - srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (saleamt - srtnamt), 2)
                            ColumnIndex += 1

                            If nettsaleqty <> 0 Then
                                avgprice = (saleamt - srtnamt) / nettsaleqty
                                If avgprice < 0 Then
                                    avgprice = avgprice * -1
                                End If
                                Textline(ColumnIndex) = FormatNum(avgprice, 2)
                                ColumnIndex += 1
                            Else
                                Textline(ColumnIndex) = FormatNum(0, 2)
                                ColumnIndex += 1
                            End If
                        ElseIf ReportFilters.Item(6) = "Sales Only" Then
                            Textline(ColumnIndex) = FormatNum(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + saleamt, 2)
                            ColumnIndex += 1
                            If saleqty <> 0 Then
                                avgprice = (saleamt) / saleqty
                                If avgprice < 0 Then
                                    avgprice = avgprice * -1
                                End If
                                Textline(ColumnIndex) = FormatNum(avgprice, 2)
                                ColumnIndex += 1
                            Else
                                Textline(ColumnIndex) = FormatNum(0, 2)
                                ColumnIndex += 1
                            End If
                        ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                            Textline(ColumnIndex) = FormatNum(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtnamt, 2)
                            ColumnIndex += 1
                            If srtnqty <> 0 Then
                                avgprice = (srtnamt) / srtnqty
                                If avgprice < 0 Then
                                    avgprice = avgprice * -1
                                End If
                                Textline(ColumnIndex) = FormatNum(avgprice, 2)
                                ColumnIndex += 1
                            Else
                                Textline(ColumnIndex) = FormatNum(0, 2)
                                ColumnIndex += 1
                            End If
                        End If
                    End If

                    If ReportFilters.Item(11) = "Y" Then
                        If ReportFilters.Item(6) = "Sales Only" Then
                            Textline(ColumnIndex) = FormatNum(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + salegstamt, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                            Textline(ColumnIndex) = FormatNum(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtngstamt, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                            Textline(ColumnIndex) = FormatNum(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + salegstamt, 2)
                            ColumnIndex += 1
                            Textline(ColumnIndex) = FormatNum(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + srtngstamt, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Net Sale" Then
                            Textline(ColumnIndex) = FormatNum(salegstamt - srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnIndex))) = 0 Then
                                Throw_Total_Footer(ColumnIndex) = 0
                            End If
                            Throw_Total_Footer(ColumnIndex) = FormatNum(CDbl(Throw_Total_Footer(ColumnIndex)) + (salegstamt - srtngstamt), 2)
                            ColumnIndex += 1
                        End If
                    End If

                    If ReportFilters.Item(12) = "Y" Then
                        If ReportFilters.Item(6) = "Sales Only" Then
                            Textline(ColumnIndex) = FormatNum(Salevch, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Sales Return Only" Then
                            Textline(ColumnIndex) = FormatNum(srtnvch, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Sales And Sales Return" Then
                            Textline(ColumnIndex) = FormatNum(Salevch, 2)
                            ColumnIndex += 1
                            Textline(ColumnIndex) = FormatNum(srtnvch, 2)
                            ColumnIndex += 1
                        ElseIf ReportFilters.Item(6) = "Net Sale" Then
                            Textline(ColumnIndex) = FormatNum(Salevch - srtnvch, 2)
                            ColumnIndex += 1
                        End If
                    End If
                    ' Built and tagged the same way as in the unfiltered branch, so a click on a
                    ' row behaves the same in both modes.
                    AccGrpListitm = New ListViewItem(Textline)
                    AccGrpListitm.Tag = "OnClickSalesAnalysis;" & AccGrpRS.Fields("pname").Value & ";" & ReportFilters.Item(1) & _
                                        ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & _
                                        ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & _
                                        ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(11) & _
                                         ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & _
                                          ";" & ReportFilters.Item(15) & ";"
                    MastList.Items.Add(AccGrpListitm)
                End If
            End If

            ' The party recordset moves on only after this party's row has been decided, whichever
            ' branch ran.
            AccGrpRS.MoveNext()
        Loop
        ' On normal completion both global flags are set to True, the same state the early-exit
        ' path leaves, and the progress bar is hidden. An abort taken inside the loop returns
        ' before it reaches these lines.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
