' Builds a ListView report of rent-out quantities still pending, one row per item and parameter
' combination, optionally split by party and material centre and priced. Each call either cancels
' a load in progress or rebuilds the report. A rebuild reads the filter values from ReportFilters,
' adds only the columns those filters enable, and runs one SQL query whose selected columns follow
' the same filters. It then fills each row in the same column order and adds up footer totals by
' column index. The shared reportAbort flag is checked on every row, so a second call through the
' refresh checkbox can stop a load that is still running.
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports GALRAZO.SharedClass
Imports ADODB

Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters indexes used here: 0 selection mode, 1 group, 2 item name or alias, 3 and 4
    ''' date range, 5 item master column shown as the name, 6 material centre, 7 unit, price and
    ''' amount, 8 party, 10 parameters; "Y" turns an optional column on. ReportReload and
    ''' Throw_Total_Footer are ByRef, so the caller sees their new values.
    ''' </summary>
    Public Sub loadDeliveryRentOutItem(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim bytProgCount As Long
        ' Only this cancel branch runs when a reload was already started and refresh is checked;
        ' setting reportAbort makes a running row loop stop, and DoEvents lets that loop run its
        ' check.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks a load as started, so the next call with the refresh box checked takes the
            ' cancel branch above.
            ReportReload = True
            LableHading.Text = "Pending Rent Out (Item Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearReportHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim Param1 As Boolean = False
            Dim Param2 As Boolean = False
            Dim Param3 As Boolean = False
            Dim Param4 As Boolean = False
            Dim Param5 As Boolean = False
            Dim Param6 As Boolean = False
            Dim Param7 As Boolean = False
            Dim Param8 As Boolean = False
            Dim Param9 As Boolean = False
            Dim Param10 As Boolean = False
            Dim Param11 As Boolean = False
            Dim Param12 As Boolean = False
            ' The number of configured parameters turns on that many leading flags; with
            ' NumberofParameter = 3 only Param1 to Param3 are true, and any value of 12 or more
            ' turns on all twelve.
            If ParameterDetails = True Then
                If udtInvParameterDet.NumberofParameter >= 12 Then Param12 = True
                If udtInvParameterDet.NumberofParameter >= 11 Then Param11 = True
                If udtInvParameterDet.NumberofParameter >= 10 Then Param10 = True
                If udtInvParameterDet.NumberofParameter >= 9 Then Param9 = True
                If udtInvParameterDet.NumberofParameter >= 8 Then Param8 = True
                If udtInvParameterDet.NumberofParameter >= 7 Then Param7 = True
                If udtInvParameterDet.NumberofParameter >= 6 Then Param6 = True
                If udtInvParameterDet.NumberofParameter >= 5 Then Param5 = True
                If udtInvParameterDet.NumberofParameter >= 4 Then Param4 = True
                If udtInvParameterDet.NumberofParameter >= 3 Then Param3 = True
                If udtInvParameterDet.NumberofParameter >= 2 Then Param2 = True
                If udtInvParameterDet.NumberofParameter >= 1 Then Param1 = True
            End If
            ' Column order here must match the order in which record() is filled in the row loop.
            ' Footer totals are stored by that same index: with party and material centre on and
            ' no parameters, Pen. Qty. is column 3.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Party Details", 330, HorizontalAlignment.Left)
            End If
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(10) = "Y" Then
                If Param1 = True Then MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
                If Param2 = True Then MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
                If Param3 = True Then MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
                If Param4 = True Then MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
                If Param5 = True Then MastList.Columns.Add("Param5", 100, HorizontalAlignment.Left)
                If Param6 = True Then MastList.Columns.Add("Param6", 100, HorizontalAlignment.Left)
                If Param7 = True Then MastList.Columns.Add("Param7", 100, HorizontalAlignment.Left)
                If Param8 = True Then MastList.Columns.Add("Param8", 100, HorizontalAlignment.Left)
                If Param9 = True Then MastList.Columns.Add("Param9", 100, HorizontalAlignment.Left)
                If Param10 = True Then MastList.Columns.Add("Param10", 100, HorizontalAlignment.Left)
                If Param11 = True Then MastList.Columns.Add("Param11", 100, HorizontalAlignment.Left)
                If Param12 = True Then MastList.Columns.Add("Param12", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Pen. Qty. ", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            setListViewStyle(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Holds 31 cells; at most 19 columns are possible (item, party, centre, 12 parameters,
            ' quantity, unit, price, amount).
            Dim record(30) As String
            Dim RowCnt As ListViewItem
            Dim rcnt As Integer = 0
            Dim TempText As String = ""
            sortGroupingInvoiceNoWiseReport("Pending_RentOut_Item", MastList)
            MastList.BeginUpdate()
            Dim sSQL As String
            Dim RS As New ADODB.Recordset
            ' Every optional column added to this select list must also be added to the GROUP BY
            ' further down, or the grouped query will not run.
            sSQL = " select vv.Item_name as iname,vv.Item_name1 as iname1,SUM(Pending) AS PENDING1,SUM(qty)AS qty1,VV.Para1 AS Paraa1,VV.Para2 AS Paraa2,VV.Para3 AS Paraa3,VV.Para4 AS Paraa4,VV.Para5 AS Paraa5,VV.Para6 AS Paraa6,VV.Para7 AS Paraa7,VV.Para8 AS Paraa8,VV.Para9 AS Paraa9,VV.Para10 AS Paraa10,VV.Para11 AS Paraa11,VV.Para12 AS Paraa12  "
            If ReportFilters(8) = "Y" Then sSQL = sSQL & " ,vv.Party_name as pname "
            If ReportFilters(6) = "Y" Then sSQL = sSQL & " ,vv.Mc_name as mname "
            If ReportFilters(7) = "Y" Then sSQL = sSQL & " ,vv.price as pricee,vv.unit_name as uname,sum(Amountt) as amount1  "
            sSQL = sSQL & " " & _
                   " from( " & _
                   " SELECT " & _
                   "  VR.dated,  (select seriescode from tran1 as t where t.vchcode=vr.vchcode) as series,vr.VchCode as vchcodee,vr.VchType as vchtypee"

            ' The displayed item name comes from the master column named in ReportFilters(5),
            ' while m2.name is kept separately as iname1 for the row tag.
            sSQL = sSQL & " , VR.VchNo as Vchnoo, m1.name as Party_name, m2." & ReportFilters(5) & " as Item_name,m2.name as Item_name1, m3.name as Mc_name, VR.MainQty as qty , "
            ' Pending is the issued quantity plus the summed quantity of adjusting rows; with
            ' MainQty 10 and adjustments summing to -4 it is 6. With no adjusting rows the IIF
            ' makes it 10.
            sSQL = sSQL & " (MainQty + IIF(A.AdjQty IS NULL, 0, A.AdjQty)) AS Pending, "
            ' Unit name is the name of the master whose code is stored in the item master's v1
            ' field.
            sSQL = sSQL & "  (SELECT name FROM master1 WHERE code IN ( SELECT v1 FROM master1 WHERE mastertype = 6 And code = VR.ItemCode )) As unit_name,"
            sSQL = sSQL & " vr.Para1,vr.Para2,vr.Para3,vr.Para4,vr.Para5,vr.Para6,vr.Para7,vr.Para8,vr.Para9,vr.Para10,vr.Para11,vr.Para12,VR.Amount / VR.MainQty As price, VR.Amount As Amountt "
            sSQL = sSQL & " FROM ((((VchItemRef As VR"
            sSQL = sSQL & " LEFT JOIN master1 As m1 On VR.PartyCode = m1.Code)"
            sSQL = sSQL & " LEFT JOIN master1 As m2 On VR.ItemCode = m2.Code)"
            sSQL = sSQL & " LEFT JOIN master1 As m3 On VR.MCCode = m3.Code)"
            ' Adjusting rows are those with Method 2 and VchType 4, summed per ItemCode and
            ' RefCode and joined back on both keys.
            sSQL = sSQL & " LEFT JOIN (SELECT ItemCode, RefCode, SUM(MainQty) AS AdjQty FROM VchItemRef WHERE Method = 2 AND VchType = 4      GROUP BY ItemCode, RefCode ) A ON A.ItemCode = VR.ItemCode AND A.RefCode = VR.RefCode) "
            ' Only source rows with VchType 11, Method 1 and RecType 64 or 65 are counted as
            ' issues.
            sSQL = sSQL & " WHERE VR.VchType = 11 And VR.Method = 1 And vr.RecType In(64,65) "

            sSQL = sSQL & " And  dated between " & FormatFieldData(CDate(ReportFilters(3)), 0, False) & " And " & FormatFieldData(CDate(ReportFilters(4)), 0, False) & ""

            If ReportFilters(0) = "ALL" Then
                sSQL = sSQL & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The IN list is closed with -1, so it becomes (-1) and is still valid if
                ' GetSelectedGroupCode returns empty text.
                sSQL = sSQL & " And vr.itemcode In (Select code from master1 where mastertype=6 And parentgrp In (" & GetSelectedGroupCode(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' Matches the item by name or alias; single quotes are doubled so the text stays
                ' one SQL string literal.
                sSQL = sSQL & " And vr.itemcode In (Select code from master1 where  mastertype=6  And (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                sSQL = sSQL & " and vr.itemcode in (" & TempSelectedItem & ")"
            End If
            ' The outer query adds up Pending, qty and Amountt over all rows that share the
            ' grouping columns. Price becomes a grouping key when column 7 is on, so the same item
            ' at two prices gives two rows.
            sSQL = sSQL & " )as vv group by vv.Item_name,vv.Item_name1,vv.Para1,vv.Para2,vv.Para3,vv.Para4,vv.Para5,vv.Para6,vv.Para7,vv.Para8,vv.Para9,vv.Para10,vv.Para11,vv.Para12  "
            If ReportFilters(6) = "Y" Then sSQL = sSQL & " ,vv.Mc_name "
            If ReportFilters(8) = "Y" Then sSQL = sSQL & " ,vv.Party_name "
            If ReportFilters(7) = "Y" Then sSQL = sSQL & " ,vv.price ,vv.unit_name"

            RS = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
            bytProgCount = 1
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If
            ' Shows the date range as day-month-year whatever format the filter strings hold.
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            Do While RS.EOF = False
                ' Checked before each row so a cancel call during DoEvents ends the load; the jump
                ' skips the totals footer.
                If reportAbort = True Then
                    RS.Close()
                    GoTo ReportEnd
                End If
                ' Percent done from a counter that starts at 1; on row 25 of 50 the bar shows 50.
                PrgressBar.Value = (bytProgCount / RS.RecordCount) * 100
                bytProgCount = bytProgCount + 1
                rcnt = 0

                rcnt = 0
                ' Clearing resets every cell to Nothing, so a skipped optional value leaves an
                ' empty cell instead of the previous row's text.
                Array.Clear(record, 0, record.Length)
                ' Rows whose summed pending quantity is zero are dropped and add nothing to the
                ' footer totals.
                If RS.Fields("Pending1").Value <> 0 Then
                    ' The item name is shown only when it differs from the previous shown row, so
                    ' consecutive rows of one item show it once. The else branch sets rcnt to 1,
                    ' the same index the first branch reaches.
                    If TempText <> RS.Fields("iname").Value Then
                        record(rcnt) = RS.Fields("iname").Value
                        rcnt = rcnt + 1
                    Else
                        record(rcnt) = ""
                        rcnt = 1
                    End If
                    TempText = RS.Fields("iname").Value

                    If ReportFilters(8) = "Y" Then
                        record(rcnt) = RS.Fields("pname").Value
                        rcnt = rcnt + 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        record(rcnt) = RS.Fields("mname").Value
                        rcnt = rcnt + 1
                    End If
                    If ReportFilters(10) = "Y" Then
                        If Param1 = True Then
                            ' rcnt advances even when the parameter is null, so later cells stay
                            ' under their own headers.
                            If IsDBNull(RS.Fields("Paraa1").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("Paraa1").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param2 = True Then
                            If IsDBNull(RS.Fields("Paraa2").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("Paraa2").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param3 = True Then
                            If IsDBNull(RS.Fields("paraa3").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa3").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param4 = True Then
                            If IsDBNull(RS.Fields("paraa4").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa4").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param5 = True Then
                            If IsDBNull(RS.Fields("paraa5").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa5").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param6 = True Then
                            If IsDBNull(RS.Fields("paraa6").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa6").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param7 = True Then
                            If IsDBNull(RS.Fields("paraa7").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa7").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param8 = True Then
                            If IsDBNull(RS.Fields("paraa8").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa8").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param9 = True Then
                            If IsDBNull(RS.Fields("paraa9").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa9").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param10 = True Then
                            If IsDBNull(RS.Fields("paraa10").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa10").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param11 = True Then
                            If IsDBNull(RS.Fields("paraa11").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa11").Value)
                            rcnt = rcnt + 1
                        End If
                        If Param12 = True Then
                            If IsDBNull(RS.Fields("paraa12").Value) = False Then record(rcnt) = MasterParameterCode2Name(RS.Fields("paraa12").Value)
                            rcnt = rcnt + 1
                        End If
                    End If
                    record(rcnt) = NumToStr(RS.Fields("Pending1").Value, QtyDecimal)
                    ' A blank footer cell is taken as 0 before adding. With 2 currency decimals,
                    ' "12.50" plus a pending 3 gives "15.50"; the quantity total uses currency
                    ' decimals, not QtyDecimal.
                    If Len(Trim(Throw_Total_Footer(rcnt))) = 0 Then Throw_Total_Footer(rcnt) = 0
                    Throw_Total_Footer(rcnt) = FormatNumberDec(CDbl(Throw_Total_Footer(rcnt)) + CDbl(RS.Fields("Pending1").Value), CompanyInfo.CurrencyDecimalPlace)
                    rcnt = rcnt + 1
                    If ReportFilters(7) = "Y" Then
                        record(rcnt) = RS.Fields("uname").Value
                        rcnt = rcnt + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        record(rcnt) = FormatNumberDec(RS.Fields("pricee").Value, CompanyInfo.CurrencyDecimalPlace)
                        rcnt = rcnt + 1
                        ' The amount cell shows the absolute value, but the footer adds the signed
                        ' amount. A row of -200 shows 200 and lowers the amount total by 200.
                        If RS.Fields("amount1").Value < 0 Then
                            record(rcnt) = FormatNumberDec(RS.Fields("amount1").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                        Else
                            record(rcnt) = FormatNumberDec(RS.Fields("amount1").Value, CompanyInfo.CurrencyDecimalPlace)
                        End If
                        If Len(Trim(Throw_Total_Footer(rcnt))) = 0 Then Throw_Total_Footer(rcnt) = 0
                        Throw_Total_Footer(rcnt) = FormatNumberDec(CDbl(Throw_Total_Footer(rcnt)) + CDbl(RS.Fields("amount1").Value), CompanyInfo.CurrencyDecimalPlace)
                        rcnt = rcnt + 1
                    End If


                    AddItemsListView(MastList, record, 0, 1, 1, 1, 0)
                    RowCnt = New ListViewItem(record)
                    If ReportFilters(8) = "Y" Then
                        ' The tag is nine semicolon-separated fields: a marker, party name, item
                        ' master name, "ONE", three empty fields, from date and to date. Without
                        ' the party column the second field is empty, so the positions stay the
                        ' same.
                        RowCnt.Tag = "DeliveryRentOutItemdl" & ";" & RS.Fields("pname").Value & ";" & RS.Fields("iname1").Value & ";" & "ONE" & ";" & "" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4)
                    Else
                        RowCnt.Tag = "DeliveryRentOutItemdl" & ";" & ";" & RS.Fields("iname1").Value & ";" & "ONE" & ";" & "" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4)
                    End If
                    MastList.Items.Add(RowCnt)
                End If
                RS.MoveNext()

            Loop
            RS.Close()
            ' addTotalFooter returns the footer array, which is assigned back to the ByRef
            ' parameter the caller reads.
            Throw_Total_Footer = addTotalFooter(MastList, Throw_Total_Footer)
        End If
' Reached after a normal load, after the abort jump and after the cancel branch. All three end
' with the same flag settings and a hidden progress bar.
ReportEnd:
        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
