' Builds the Gate Pass In Statement in a ListView. It resets the list and headings and picks
' optional columns from the report filters. It then runs one query over vchgatepassref method 1
' rows of vchtype 28, with subqueries for party, location, quantity, amount, unit, series and the
' matching method 2 row, and adds one list row per kept record. Quantity, and amount when shown,
' are summed into Throw_Total_Footer at the column index each occupies. AppGlobals.reportAbort
' stops the loop, and both exit paths leave tmpentercnt and reportAbort True and the progress bar
' hidden.
Imports ADODB
Imports System.Math
Imports System.Data.SQLite


Partial Public Class AdvInvRepModule


    Public Sub loadPendingGatePassInlist1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim temp_initialcount As Long

        ' A second entry with refresh ticked after a load has started is a stop request. It sets
        ' the abort flag that the record loop checks and returns without reloading.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marked before loading, so the next entry with refresh ticked is treated as a stop
        ' request.
        ReportReload = True


        LableHading.Text = "Gate Pass In Statement"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        FillHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header 4 and header 5 are written after FillHeading, so these texts replace whatever
        ' that call put there.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeCP Then
            Lbl_Header5.Text = "From : " & Disp_Date(CDate(ReportFilters(4))) & " To : " & Disp_Date(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Gate Pass No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Description", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        ' Amount and Location are optional. The row loop tests the same filters 8 and 7 in the
        ' same order, so the cells line up with these headers.
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Adj. Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Adj. Vchno.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Adj. Vchtype", 100, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Only slots 0-10 are cleared for each row, and at most 11 are filled: 6 fixed cells, 2
        ' optional ones and 3 adjustment cells.
        Dim tempArr(0 To 50) As String
        Call ListView_Settings("PendingGatePassInlist", MastList)

        Dim lvwitm As ListViewItem
        Dim x As Double
        Dim StrCmd As String

        StrCmd = "   select dated,vchno,vchtype,vchcode,itemdesc, partycode, refcode, "
        ' ReportFilters(6) names the master1 column that is read as the party name, and it is
        ' placed in the SQL as given.
        StrCmd &= " (select " & ReportFilters(6) & " from master1 as m where m.code=vchgatepassref.Partycode) as party_name,"

        StrCmd &= " (select name from master1 as m where m.code=vchgatepassref.mccode) as mclocation, "

        StrCmd &= " (select v1 from tran2 as t where t.vchcode=vchgatepassref.vchcode) as qty,"
        StrCmd &= "  (select v11 from tran2 as t where t.vchcode=vchgatepassref.vchcode) as amt,"
        StrCmd &= " (select name from master1 where code in(select v4 from tran2 as t where t.vchcode=vchgatepassref.vchcode)) as unit,"
        ' These three subqueries find the method 2 row with the same refcode. They come back null
        ' when no such row exists, and the pending test below relies on that.
        StrCmd &= " (select vchno from vchgatepassref as v where v.refcode=vchgatepassref.refcode and v.method =2) as adjvchno,"
        StrCmd &= " (select vchtype from vchgatepassref as v where v.refcode=vchgatepassref.refcode and v.method =2) as adjvchtype,"
        StrCmd &= " (select dated from vchgatepassref as v where v.refcode=vchgatepassref.refcode and v.method =2) as adjdate,"
        StrCmd &= " (select seriescode from tran1 as t where t.vchcode=vchgatepassref.vchcode) as seriescode"

        StrCmd &= " from vchgatepassref where  method=1 and vchtype= " & 28 & ""

        ' GROUP appends -1 to the code list returned by GetParent_Group_Code. ONE matches name or
        ' alias, with single quotes doubled. SELECTED uses the code list held in
        ' AppGlobals.TempSelectedAccount.
        If ReportFilters(0) = "ALL" Then
            StrCmd &= ""
        ElseIf ReportFilters(0) = "GROUP" Then
            StrCmd &= "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & GetParent_Group_Code(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            StrCmd &= "  and partycode in (select code from master1 where  mastertype=2   and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
        ElseIf ReportFilters(0) = "SELECTED" Then
            StrCmd &= "  and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        End If

        If ReportFilters(3) = "--All Series--" Then
            StrCmd &= ""
        Else
            StrCmd &= " and seriescode = " & MastFunctions.MasterSeriesName2Code(ReportFilters(3), 28) & "  "
        End If

        ' Both ends of the date range are inclusive.
        StrCmd &= " and dated >= " & FormatDateTime(CDate(ReportFilters(4)), 0, False) & "" &
                   "  and dated <= " & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "  "


        StrCmd &= "  order by dated"

        Dim Pendinglist As Recordset
        Pendinglist = New Recordset
        Pendinglist = QueryExecutor.RunSqlQueryReturn(StrCmd, 1)
        ' The counter starts at 1, so record 3 of 12 sets the bar to 3 / 12 * 100 = 25 and the
        ' last record reaches 100.
        temp_initialcount = 1
        Dim DbFlag As Boolean
        While Pendinglist.EOF = False
            ' The abort flag can be set by a second entry while this loop runs, because DoEvents
            ' elsewhere lets other input through.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If

            PrgressBar.Value = (temp_initialcount / Pendinglist.RecordCount) * 100
            temp_initialcount = temp_initialcount + 1

            tempArr(0) = "" : tempArr(1) = "" : tempArr(2) = "" : tempArr(3) = "" : tempArr(4) = "" : tempArr(5) = ""
            tempArr(6) = "" : tempArr(7) = "" : tempArr(8) = "" : tempArr(9) = "" : tempArr(10) = ""
            x = 0

            ' With "Pending Only", a record is kept only when all three adj values are null. Any
            ' other value of filter 9 keeps every record.
            If ReportFilters(9) = "Pending Only" Then

                If IsDBNull(Pendinglist.Fields("adjdate").Value) = True And IsDBNull(Pendinglist.Fields("adjvchno").Value) = True _
                    And IsDBNull(Pendinglist.Fields("adjvchtype").Value) = True Then
                    DbFlag = True
                Else
                    DbFlag = False
                End If

            Else
                DbFlag = True
            End If

            If DbFlag = True Then
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeCP Then
                    tempArr(CInt(x)) = Disp_Date(CDate(Pendinglist.Fields("dated").Value))
                Else
                    tempArr(CInt(x)) = Format(Pendinglist.Fields("dated").Value, "dd-MM-yyyy")
                End If
                x = x + 1
                tempArr(CInt(x)) = Trim(Pendinglist.Fields("vchno").Value)
                x = x + 1
                tempArr(CInt(x)) = Pendinglist.Fields("party_name").Value
                x = x + 1
                tempArr(CInt(x)) = Pendinglist.Fields("itemdesc").Value
                x = x + 1
                tempArr(CInt(x)) = Disp_Amt(Pendinglist.Fields("qty").Value, InventorySettings.QtyDecimal)
                ' Footer totals are indexed by column position, so the quantity total sits at
                ' index 4, and an empty slot starts from "0". For example, quantities 2.5 and 3
                ' leave "5.5" there.
                If Len(Trim(Throw_Total_Footer(CInt(x)))) = 0 Then Throw_Total_Footer(CInt(x)) = "0"
                Throw_Total_Footer(CInt(x)) = MathRound(CDbl(Throw_Total_Footer(CInt(x))) + CDbl(Pendinglist.Fields("qty").Value), 2)
                x = x + 1
                tempArr(CInt(x)) = Pendinglist.Fields("unit").Value
                x = x + 1
                ' When shown, Amount takes index 6 and its total is kept at the same index.
                ' Location then moves one place to the right.
                If ReportFilters(8) = "Y" Then
                    tempArr(CInt(x)) = MathRound(CDbl(Pendinglist.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(CInt(x)))) = 0 Then Throw_Total_Footer(CInt(x)) = "0"
                    Throw_Total_Footer(CInt(x)) = MathRound(CDbl(Throw_Total_Footer(CInt(x))) + CDbl(Pendinglist.Fields("amt").Value), 2)
                    x = x + 1
                End If

                If ReportFilters(7) = "Y" Then
                    If Not IsDBNull(Pendinglist.Fields("mclocation").Value) Then tempArr(CInt(x)) = Pendinglist.Fields("mclocation").Value
                    x = x + 1
                End If

                ' Each adjustment cell is written, and x advanced, only when its value is not
                ' null.
                If Not IsDBNull(Pendinglist.Fields("adjdate").Value) Then
                    tempArr(CInt(x)) = Format(Pendinglist.Fields("adjdate").Value, "dd-MM-yyyy")
                    x = x + 1
                End If

                If Not IsDBNull(Pendinglist.Fields("adjvchno").Value) Then
                    tempArr(CInt(x)) = Trim(Pendinglist.Fields("adjvchno").Value)
                    x = x + 1
                End If

                If Not IsDBNull(Pendinglist.Fields("adjvchtype").Value) Then
                    tempArr(CInt(x)) = MastFunctions.Vchtype2ShortName(CLng(Pendinglist.Fields("adjvchtype").Value))
                    x = x + 1
                End If

                lvwitm = New ListViewItem(tempArr)

                ' A record with all three adjustment values gets a tag that starts with
                ' "PendingGatePassInlist_OnEnter". The tag then holds the date range, the amount
                ' flag, partycode and refcode, each followed by ";". Any other record gets
                ' "vchcode;vchtype;seriescode;".
                If Not IsDBNull(Pendinglist.Fields("adjdate").Value) And Not IsDBNull(Pendinglist.Fields("adjvchno").Value) _
                       And Not IsDBNull(Pendinglist.Fields("adjvchtype").Value) Then
                    lvwitm.Tag = "PendingGatePassInlist_OnEnter" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & Pendinglist.Fields("partycode").Value & ";" & Pendinglist.Fields("refcode").Value & ";"
                Else
                    lvwitm.Tag = Pendinglist.Fields("Vchcode").Value & ";" & Pendinglist.Fields("vchtype").Value & ";" & Pendinglist.Fields("SeriesCode").Value & ";"
                End If

                MastList.Items.Add(lvwitm)

            End If

            Pendinglist.MoveNext()
        End While

        ' This is reached after normal completion and after an abort alike. It leaves the flags
        ' True, so a later entry with refresh ticked will still return at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
