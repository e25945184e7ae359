' Fills a ListView with a report headed "Internal Challan In Register". It reads filter choices
' from ReportFilters, adds columns to match them, builds one SQL query over vchjobdetails, and
' adds one row per returned record. The column headings and the per-row FieldData array come from
' two parallel runs of the same conditions, so each optional column is added and filled in the
' same order. Changing one run without the other puts every later value under the wrong heading
' and into the wrong footer total. Quantity and amount totals build up in Throw_Total_Footer at
' the index of their column. ReportReload and the gCompInfo flags reportAbort and tmpentercnt are
' shared with the caller and decide whether a call builds the report or only stops.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class ChallanRepModule
    ''' <summary>
    ''' ReportFilters must hold at least 23 entries, because slots 0 through 22 are read.
    ''' Throw_Total_Footer must reach the highest totalled column index: 17 for Amount when every
    ''' optional column before it is on (2 fixed, 2 job, 1 tracking, 3 names, 5 parameters, unit, 2
    ''' quantities, price). ReportReload is ByRef, so its new value goes back to the caller.
    ''' </summary>
    Public Sub loadInternalChallanStatementReg(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with gCompInfo.Comp_CompanyDateType, both for the header date range and for
        ' each row's date. It picks ASTDATETOSTR when they match and a dd-MM-yyyy Format
        ' otherwise.
        Const gCompN As String = CompanyDateTypeAD
        Dim intCount As Long
        Dim udtPara As ConfigurationInfo.udtInvParameterSetting
        Dim udtItemDetails As MasterConfig.udtMasterItemGrp
        Dim ItemGrpCode As Long
        Dim strFlg As String
        Dim FieldData() As String
        Dim itmlistItem As System.Windows.Forms.ListViewItem

        ' If both conditions hold, the call builds nothing. It raises the abort and enter flags,
        ' hides the progress bar and falls through to the shared ending. Example: a first call
        ' with ReportReload False builds the report and sets it True, so a later call with
        ' RefreshReport checked takes this branch. And is not short-circuiting, but both operands
        ' are plain property reads.
        If RefreshReport.Checked = True And ReportReload = True Then
            gCompInfo.tmpentercnt = True
            gCompInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build so that the caller's variable records that a report has been
            ' loaded, and the stop branch above applies next time.
            ReportReload = True

            LableHading.Text = "Internal Challan In Register"
            ' Items and columns are both cleared, because the column set changes with the filters
            ' and old rows would not line up with new headings.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call Set_Header_Footer_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' -1 is the default group code. It is also what the parameter configuration is loaded
            ' with whenever no specific item group applies.
            ItemGrpCode = -1
            strFlg = ""

            ' ReportFilters holds Objects, and Option Strict Off lets them be compared with
            ' strings directly. For a single item, the item name in slot 9 is turned into a code
            ' with type 6 and then into that item's parent group code. For a group, the group name
            ' in slot 8 is looked up with type 5.
            If ReportFilters(7) = "ONE" Then
                ItemGrpCode = mCore.MasterCode2ParGrpCode(mCore.MasterName2Code(ReportFilters(9), 6))
            ElseIf ReportFilters(7) = "GROUP" Then
                ItemGrpCode = mCore.MasterName2Code(ReportFilters(8), 5)
            End If

            ' The group record is loaded even when ItemGrpCode is still -1. Its
            ' ParameterConfigType then decides whether the group's own parameter setup is used.
            udtItemDetails = mItemGroup.LoadItemGrpMaster(ItemGrpCode)

            ' A group whose ParameterConfigType is 0 falls back to -1, so the next load uses the
            ' -1 parameter configuration rather than the group's.
            If udtItemDetails.ParameterConfigType = 0 Then
                ItemGrpCode = -1
            End If
            ' These filter modes have no single group, so any group code found above is discarded
            ' here.
            If ReportFilters(7) = "ALL" Or ReportFilters(7) = "SELECTED" Or ReportFilters(7) = "CATEGORY" Then
                ItemGrpCode = -1
            End If

            'Parameters
            udtPara = mParameter.LoadConfigParameter(ItemGrpCode)

            ' The order of columns from here down must match the order in which the row loop fills
            ' FieldData.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            ' Slot 19 = "Y" adds two columns. The row loop advances its position by two under the
            ' same test.
            If ReportFilters(19) = "Y" Then
                MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(20) = "Y" Then
                MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Source Location", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Target Location", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 220, HorizontalAlignment.Left)
            ' Parameter columns appear only when slot 18 is "Y". SrNo from 1 to 5 adds that many P
            ' columns and sets strFlg to the matching list of para columns for the SELECT. For
            ' example, SrNo 3 gives ",para1,para2,para3". Any other SrNo adds no columns and
            ' leaves strFlg empty.
            If ReportFilters(18) = "Y" Then
                If udtPara.SrNo = 1 Then
                    MastList.Columns.Add("P1(" & udtPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    strFlg = ",para1"
                ElseIf udtPara.SrNo = 2 Then
                    MastList.Columns.Add("P1(" & udtPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    strFlg = ",para1,para2"
                ElseIf udtPara.SrNo = 3 Then
                    MastList.Columns.Add("P1(" & udtPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    strFlg = ",para1,para2,para3"
                ElseIf udtPara.SrNo = 4 Then
                    MastList.Columns.Add("P1(" & udtPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    strFlg = ",para1,para2,para3,para4"
                ElseIf udtPara.SrNo = 5 Then
                    MastList.Columns.Add("P1(" & udtPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPara.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    strFlg = ",para1,para2,para3,para4,para5"
                End If
            End If

            ' The Unit column is always present and sits after any parameter columns.
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Slot 16 must be exactly "All", "Main" or "Alternate". Any other value adds no
            ' quantity column, and the row loop adds no quantity cell.
            If ReportFilters(16) = "All" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(16) = "Main" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(16) = "Alternate" Then
                MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
            End If
            ' Price and Amount are added as a pair. Only Amount is totalled later.
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Controlled by a company setting, not by a report filter. The row loop checks the
            ' same setting.
            If gCompSettings.EnableProcessManagement = True Then
                MastList.Columns.Add("Process", 220, HorizontalAlignment.Left)
            End If

            ' These twenty columns line up with opp1 to opp20, which the query selects only under
            ' the same slot 21 test.
            If ReportFilters(21) = "Y" Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
            ' Called after every column exists, so the font applies to the final column set.
            Call SetFontSize(MastList)

            ' Slot 1 is the account filter mode. Its group or category name is in slot 2 and its
            ' single account name is in slot 3.
            If ReportFilters(1) = "ALL" Then Lbl_Header2.Text = "All Accounts"
            If ReportFilters(1) = "SELECTED" Then Lbl_Header2.Text = "Selected Accounts"
            If ReportFilters(1) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(2)
            If ReportFilters(1) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters(3)
            If ReportFilters(1) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            ' Slot 7 is the item filter mode. The group name comes from slot 8, and both the
            ' single-item name and the category caption come from slot 9.
            If ReportFilters(7) = "ALL" Then Lbl_Header3.Text = "All Items"
            If ReportFilters(7) = "SELECTED" Then Lbl_Header3.Text = "Selected Items"
            If ReportFilters(7) = "GROUP" Then Lbl_Header3.Text = "Group Name : " & ReportFilters(8)
            If ReportFilters(7) = "ONE" Then Lbl_Header3.Text = "Item Name : " & ReportFilters(9)
            If ReportFilters(7) = "CATEGORY" Then Lbl_Header3.Text = "Category Name : " & ReportFilters(9)


            Lbl_Header4.Text = "Unit : " & ReportFilters(9) & ""

            ' Slots 13 and 14 are the from and to dates. Here they are only formatted for display;
            ' the query uses them separately.
            If gCompInfo.Comp_CompanyDateType = gCompN Then
                Lbl_Header5.Text = "From : " & ASTDATETOSTR(ReportFilters(13)) & " To : " & ASTDATETOSTR(ReportFilters(14))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(14)), "dd-MM-yyyy")
            End If

            ' FieldData gets indices 0 to 40, which is room for the widest row of 39 values
            ' (indices 0 to 38).
            ReDim FieldData(40)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim strTransTyp As String
            Dim strSQLQuery As String

            ' Slot 22 picks which MatIssRecType values the series subquery accepts. Any other
            ' value leaves strTransTyp as Nothing, which concatenates as an empty string.
            If ReportFilters(22) = "ALL" Then
                strTransTyp = "in (0,19,18)"
            ElseIf ReportFilters(22) = "Fixed Mode" Then
                strTransTyp = "in (0)"
            ElseIf ReportFilters(22) = "Consumption" Then
                strTransTyp = "in (19)"
            ElseIf ReportFilters(22) = "Job Issue" Then
                strTransTyp = "in (18)"
            End If

            ' strFlg is non-empty only when slot 18 is "Y", so when it is not, both branches
            ' produce the same select list.
            If ReportFilters(18) = "Y" Then
                strSQLQuery = "select  * from (select V5, V3,V8,V13,V15,refcode,vchcode,vchtype,vchno,dated,jobid,trackingid " & strFlg & " "
            Else
                strSQLQuery = "select * from (select V5, V3,V8,V13,V15,refcode,vchcode,vchtype,vchno,dated,jobid,trackingid "
            End If


            ' Each lookup subquery turns a code into a display name inside the query. The row loop
            ' then reads names directly instead of resolving codes one by one.
            strSQLQuery = strSQLQuery & " ,processid,duedated,(select name from master1 where code=vchjobdetails.processid) as Processname"
            strSQLQuery = strSQLQuery & " , (select SeriesCode From tran1 where  Tran1.vchcode = vchjobdetails.vchcode ) as Vseries"
            ' The text in slot 15 is spliced in as the master1 column used for ItemName, so it
            ' must name a real column of master1.
            strSQLQuery = strSQLQuery & " ,mastercode1,mastercode3,(select " & ReportFilters(15) & "  from master1 where code=vchjobdetails.mastercode1) as ItemName"
            If ReportFilters(21) = "Y" Then
                ' Each op subquery ends with a comma except the last, and the next segment starts
                ' with its own comma. The list stays valid both with and without this block.
                strSQLQuery = strSQLQuery & " , (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
                strSQLQuery = strSQLQuery & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
                strSQLQuery = strSQLQuery & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
                strSQLQuery = strSQLQuery & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
                strSQLQuery = strSQLQuery & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
                strSQLQuery = strSQLQuery & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
                strSQLQuery = strSQLQuery & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
                strSQLQuery = strSQLQuery & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
                strSQLQuery = strSQLQuery & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
                strSQLQuery = strSQLQuery & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
                strSQLQuery = strSQLQuery & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
                strSQLQuery = strSQLQuery & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
                strSQLQuery = strSQLQuery & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
                strSQLQuery = strSQLQuery & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
                strSQLQuery = strSQLQuery & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
                strSQLQuery = strSQLQuery & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
                strSQLQuery = strSQLQuery & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
                strSQLQuery = strSQLQuery & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
                strSQLQuery = strSQLQuery & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
                strSQLQuery = strSQLQuery & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
            End If
            ' PartyName (mastercode2) fills the Target Location column and PartyName2
            ' (mastercode3) fills Source Location. UnitName is the master1 name for v2.
            strSQLQuery = strSQLQuery & " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            strSQLQuery = strSQLQuery & " ,(select name from master1 where code=vchjobdetails.mastercode3) as PartyName2"
            strSQLQuery = strSQLQuery & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' Only voucher type 40 rows with method 1 are considered. Every filter below narrows
            ' this set with AND.
            strSQLQuery = strSQLQuery & "  from vchjobdetails where vchtype in (40) and method=1  "
            ' Both ends of the date range are inclusive. The dates are inserted as FormatDateTime
            ' general-date text.
            strSQLQuery = strSQLQuery & " and dated>=" & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(14)), DateFormat.GeneralDate, False) & " "

            strSQLQuery = strSQLQuery & " and rectype in (" & 801 & ")"

            If ReportFilters(7) = "ALL" Then
                strSQLQuery = strSQLQuery & ""
            End If
            If ReportFilters(7) = "GROUP" Then
                ' -1 follows the GetMasterCodeComma result directly inside the IN list, so if that
                ' result is empty the list becomes (-1).
                strSQLQuery = strSQLQuery & " and  mastercode1 in (select code from master1 where parentgrp in (" & GetMasterCodeComma(ReportFilters(8)) & "-1))"
            End If
            If ReportFilters(7) = "ONE" Then
                strSQLQuery = strSQLQuery & " and mastercode1 = " & mCore.MasterName2Code(ReportFilters(9), 6) & ""
            End If
            If ReportFilters(7) = "SELECTED" Then
                ' TempSelectedItem must already hold a comma-separated code list when slot 7 is
                ' "SELECTED". It is pasted into the IN clause as it stands.
                strSQLQuery = strSQLQuery & " and mastercode1 in ( " & gCompInfo.TempSelectedItem & ") "
            End If
            If ReportFilters(7) = "CATEGORY" Then
                ' Item categories are resolved from slot 8 with master type 121, and items are
                ' matched through mastercategory.
                strSQLQuery = strSQLQuery & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & mCore.MasterName2Code(ReportFilters(8), 121) & "))"
            End If

            ' The slot 1 account filter applies to mastercode3, which is the Source Location
            ' column. Group matches are limited to master1 rows of mastertype 11.
            If ReportFilters(1) = "ALL" Then
                strSQLQuery = strSQLQuery & ""
            End If
            If ReportFilters(1) = "GROUP" Then
                strSQLQuery = strSQLQuery & " and mastercode3 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMasterCodeComma(ReportFilters(2), False) & "-1))"
            End If
            If ReportFilters(1) = "ONE" Then
                strSQLQuery = strSQLQuery & " and mastercode3 = " & mCore.MasterName2Code(ReportFilters(3), 11) & ""
            End If
            If ReportFilters(1) = "SELECTED" Then
                strSQLQuery = strSQLQuery & " and mastercode3 in (" & gCompInfo.TempSelectedAccount & ")"
            End If
            If ReportFilters(1) = "CATEGORY" Then
                strSQLQuery = strSQLQuery & " and mastercode3 in(select mastercode from mastercategory where catecode in (" & mCore.MasterName2Code(ReportFilters(2), 101) & "))"
            End If

            ' The slot 4 account filter applies to mastercode2, which is the Target Location
            ' column. Its group, single-name and category values are in slots 5 and 6.
            If ReportFilters(4) = "ALL" Then
                strSQLQuery = strSQLQuery & ""
            End If
            If ReportFilters(4) = "GROUP" Then
                strSQLQuery = strSQLQuery & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMasterCodeComma(ReportFilters(5), False) & "-1))"
            End If
            If ReportFilters(4) = "ONE" Then
                strSQLQuery = strSQLQuery & " and mastercode2 = " & mCore.MasterName2Code(ReportFilters(6), 11) & ""
            End If
            If ReportFilters(4) = "SELECTED" Then
                ' This uses the same TempSelectedAccount list as the slot 1 SELECTED case.
                strSQLQuery = strSQLQuery & " and mastercode2 in (" & gCompInfo.TempSelectedAccount & ")"
            End If
            If ReportFilters(4) = "CATEGORY" Then
                strSQLQuery = strSQLQuery & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & mCore.MasterName2Code(ReportFilters(5), 101) & "))"
            End If

            ' Only "GROUP" and "ONE" narrow by process. Any other value in slot 10 adds no process
            ' condition.
            If ReportFilters(10) = "ALL" Then
                strSQLQuery = strSQLQuery & ""
            End If
            If ReportFilters(10) = "GROUP" Then
                strSQLQuery = strSQLQuery & " and processid in (select code from master1 as m where m.parentgrp in (" & mCore.MasterName2Code(ReportFilters(11), 207) & "))"
            End If

            If ReportFilters(10) = "ONE" Then
                strSQLQuery = strSQLQuery & " and processid=" & mCore.MasterName2Code(ReportFilters(12), 206) & ""
            End If


            ' Both branches limit Vchcode to Tran1 vouchers of type 40 with an accepted
            ' MatIssRecType in the same date range. A named series in slot 0 also fixes
            ' seriescode.
            If ReportFilters(0) = "--All Series--" Then
                strSQLQuery = strSQLQuery & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " & strTransTyp & " and dated>=" & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(14)), DateFormat.GeneralDate, False) & ")"
            Else
                strSQLQuery = strSQLQuery & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " & strTransTyp & " and seriescode = " & mCore.MasterSeriesName2Code(ReportFilters(0), 40) _
                                            & "   and dated>=" & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(14)), DateFormat.GeneralDate, False) & ")"
            End If

            ' The filtered rows are wrapped as derived table v so the final order is by date, then
            ' voucher number, then voucher code.
            strSQLQuery = strSQLQuery & " ) as v order by dated,vchno,vchcode "
            Dim rsMater As ADODB.Recordset
            rsMater = New ADODB.Recordset
            ' The recordset returned by RunSqlQueryReturn replaces the one created on the line
            ' above.
            rsMater = mExecQuery.RunSqlQueryReturn(strSQLQuery, 1)

            ' intCount counts the row being shown, starting at 1, so the progress bar reaches 100
            ' on the last row.
            intCount = 1

            ' Drawing is suspended while rows are added. EndUpdate after the If block resumes it.
            MastList.BeginUpdate()

            Dim Counter As Integer = 0
            Dim TransactionExist As Boolean = False


            Do While rsMater.EOF = False
                ' The loop stops as soon as reportAbort is True. It only gets past the first check
                ' if reportAbort is False on entry, and this method never sets it to False; it
                ' sets it to True when it finishes.
                If gCompInfo.reportAbort = True Then
                    Exit Do
                End If
                ' Percent done before intCount is increased. With 3 records the values are 33.33,
                ' 66.67 and 100, which implicit conversion to the Integer property stores as 33,
                ' 67 and 100.
                PrgressBar.Value = (intCount / rsMater.RecordCount) * 100

                intCount = intCount + 1

                ' Clearing every slot matters because a DBNull field leaves its cell untouched.
                ' Without this, a null cell would show the previous row's value.
                For FieldIndex As Integer = 0 To 39
                    FieldData(FieldIndex) = ""
                Next FieldIndex
                ' Counter is the position of the next cell and must move exactly as the column
                ' headers were added. Every optional block advances it even when the field is
                ' null.
                Counter = 0
                TransactionExist = False


                TransactionExist = True


                If TransactionExist = True Then
                    ' Same date-format choice as the header range, applied to each row's dated
                    ' value.
                    If gCompInfo.Comp_CompanyDateType = gCompN Then
                        FieldData(Counter) = ASTDATETOSTR(rsMater.Fields("dated").Value)
                    Else
                        FieldData(Counter) = Format(rsMater.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    Counter = Counter + 1
                    ' A null voucher number leaves the cell empty, and the position still
                    ' advances.
                    If IsDBNull(rsMater.Fields("vchno").Value) = False Then FieldData(Counter) = VB.Trim(rsMater.Fields("vchno").Value)

                    Counter = Counter + 1

                    ' Matches the two columns added for slot 19. The due date is shown as the raw
                    ' field value, without the date formatting used for dated.
                    If ReportFilters(19) = "Y" Then
                        If IsDBNull(rsMater.Fields("jobid").Value) = False Then
                            FieldData(Counter) = rsMater.Fields("jobid").Value
                        End If
                        Counter = Counter + 1
                        If IsDBNull(rsMater.Fields("duedated").Value) = False Then FieldData(Counter) = rsMater.Fields("duedated").Value
                        Counter = Counter + 1
                    End If
                    If ReportFilters(20) = "Y" Then
                        If IsDBNull(rsMater.Fields("trackingid").Value) = False Then
                            FieldData(Counter) = rsMater.Fields("trackingid").Value
                        End If
                        Counter = Counter + 1

                    End If


                    ' Source Location shows PartyName2, the name behind mastercode3. Target
                    ' Location then shows PartyName, the name behind mastercode2.
                    If IsDBNull(rsMater.Fields("PartyName2").Value) = False Then FieldData(Counter) = rsMater.Fields("PartyName2").Value
                    Counter = Counter + 1

                    If IsDBNull(rsMater.Fields("PartyName").Value) = False Then FieldData(Counter) = rsMater.Fields("PartyName").Value
                    Counter = Counter + 1

                    If IsDBNull(rsMater.Fields("ItemName").Value) = False Then FieldData(Counter) = rsMater.Fields("ItemName").Value
                    Counter = Counter + 1

                    ' The same SrNo branch as the headers, so only the para columns named in
                    ' strFlg are read. Each stored code is shown as a name through
                    ' MasterParameterCode2Name.
                    If ReportFilters(18) = "Y" Then
                        If udtPara.SrNo = 1 Then
                            If IsDBNull(rsMater.Fields("para1").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para1").Value)
                            End If
                            Counter = Counter + 1
                        ElseIf udtPara.SrNo = 2 Then
                            If IsDBNull(rsMater.Fields("para1").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para1").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para2").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para2").Value)
                            End If
                            Counter = Counter + 1
                        ElseIf udtPara.SrNo = 3 Then
                            If IsDBNull(rsMater.Fields("para1").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para1").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para2").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para2").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para3").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para3").Value)
                            End If
                            Counter = Counter + 1
                        ElseIf udtPara.SrNo = 4 Then
                            If IsDBNull(rsMater.Fields("para1").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para1").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para2").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para2").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para3").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para3").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para4").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para4").Value)
                            End If
                            Counter = Counter + 1
                        ElseIf udtPara.SrNo = 5 Then
                            If IsDBNull(rsMater.Fields("para1").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para1").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para2").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para2").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para3").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para3").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para4").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para4").Value)
                            End If
                            Counter = Counter + 1
                            If IsDBNull(rsMater.Fields("para5").Value) = False Then
                                FieldData(Counter) = mCore.MasterParameterCode2Name(rsMater.Fields("para5").Value)
                            End If
                            Counter = Counter + 1
                        End If
                    End If

                    ' UnitName is read whatever the filters are, matching the Unit column that is
                    ' always added.
                    If IsDBNull(rsMater.Fields("UnitName").Value) = False Then FieldData(Counter) = rsMater.Fields("UnitName").Value
                    Counter = Counter + 1

                    ' V3 is the main quantity and V8 the alternate. Each non-null value is shown
                    ' and added to the footer entry at the same column index. For example, an
                    ' empty footer slot 8 plus V3 = 12.5 becomes 0 + 12.5, passed through
                    ' Format_Number with 2.
                    If ReportFilters(16) = "All" Then
                        If IsDBNull(rsMater.Fields("V3").Value) = False Then
                            FieldData(Counter) = Format_Number(rsMater.Fields("V3").Value, 2)
                            ' A blank footer entry is first set to 0 so that CDbl can parse it.
                            ' Each later row parses the previously formatted total and adds to it.
                            If VB.Len(VB.Trim(Throw_Total_Footer(Counter))) = 0 Then Throw_Total_Footer(Counter) = 0
                            Throw_Total_Footer(Counter) = Format_Number(CDbl(Throw_Total_Footer(Counter)) + CDbl(rsMater.Fields("V3").Value), 2)
                        End If
                        Counter = Counter + 1
                        If IsDBNull(rsMater.Fields("V8").Value) = False Then
                            FieldData(Counter) = Format_Number(rsMater.Fields("V8").Value, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(Counter))) = 0 Then Throw_Total_Footer(Counter) = 0
                            Throw_Total_Footer(Counter) = Format_Number(CDbl(Throw_Total_Footer(Counter)) + CDbl(rsMater.Fields("V8").Value), 2)
                        End If
                        Counter = Counter + 1
                    ElseIf ReportFilters(16) = "Main" Then
                        If IsDBNull(rsMater.Fields("V3").Value) = False Then
                            FieldData(Counter) = Format_Number(rsMater.Fields("V3").Value, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(Counter))) = 0 Then Throw_Total_Footer(Counter) = 0
                            Throw_Total_Footer(Counter) = Format_Number(CDbl(Throw_Total_Footer(Counter)) + CDbl(rsMater.Fields("V3").Value), 2)
                        End If
                        Counter = Counter + 1
                    ElseIf ReportFilters(16) = "Alternate" Then
                        If IsDBNull(rsMater.Fields("V8").Value) = False Then
                            FieldData(Counter) = Format_Number(rsMater.Fields("V8").Value, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(Counter))) = 0 Then Throw_Total_Footer(Counter) = 0
                            Throw_Total_Footer(Counter) = Format_Number(CDbl(Throw_Total_Footer(Counter)) + CDbl(rsMater.Fields("V8").Value), 2)
                        End If
                        Counter = Counter + 1
                    End If

                    ' Price (V5) is only displayed. Amount (V15) is also added to the footer total
                    ' at its column index, the same way the quantities are.
                    If ReportFilters(17) = "Y" Then
                        FieldData(Counter) = Format_Number(rsMater.Fields("V5").Value, 2)
                        Counter = Counter + 1
                        FieldData(Counter) = Format_Number(rsMater.Fields("V15").Value, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(Counter))) = 0 Then Throw_Total_Footer(Counter) = 0
                        Throw_Total_Footer(Counter) = Format_Number(CDbl(Throw_Total_Footer(Counter)) + CDbl(rsMater.Fields("V15").Value), 2)
                        Counter = Counter + 1

                    End If

                    ' Uses the same company setting as the Process column header, so the position
                    ' stays aligned.
                    If gCompSettings.EnableProcessManagement = True Then
                        If IsDBNull(rsMater.Fields("Processname").Value) = False Then FieldData(Counter) = rsMater.Fields("Processname").Value
                        Counter = Counter + 1
                    End If

                    ' Op values are shown as returned, without number formatting or totals, and
                    ' each advances the position once.
                    If ReportFilters(21) = "Y" Then
                        If IsDBNull(rsMater.Fields("opp1").Value) = False Then FieldData(Counter) = rsMater.Fields("opp1").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp2").Value) = False Then FieldData(Counter) = rsMater.Fields("opp2").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp3").Value) = False Then FieldData(Counter) = rsMater.Fields("opp3").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp4").Value) = False Then FieldData(Counter) = rsMater.Fields("opp4").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp5").Value) = False Then FieldData(Counter) = rsMater.Fields("opp5").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp6").Value) = False Then FieldData(Counter) = rsMater.Fields("opp6").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp7").Value) = False Then FieldData(Counter) = rsMater.Fields("opp7").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp8").Value) = False Then FieldData(Counter) = rsMater.Fields("opp8").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp9").Value) = False Then FieldData(Counter) = rsMater.Fields("opp9").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp10").Value) = False Then FieldData(Counter) = rsMater.Fields("opp10").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp11").Value) = False Then FieldData(Counter) = rsMater.Fields("opp11").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp12").Value) = False Then FieldData(Counter) = rsMater.Fields("opp12").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp13").Value) = False Then FieldData(Counter) = rsMater.Fields("opp13").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp14").Value) = False Then FieldData(Counter) = rsMater.Fields("opp14").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp15").Value) = False Then FieldData(Counter) = rsMater.Fields("opp15").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp16").Value) = False Then FieldData(Counter) = rsMater.Fields("opp16").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp17").Value) = False Then FieldData(Counter) = rsMater.Fields("opp17").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp18").Value) = False Then FieldData(Counter) = rsMater.Fields("opp18").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp19").Value) = False Then FieldData(Counter) = rsMater.Fields("opp19").Value
                        Counter = Counter + 1

                        If IsDBNull(rsMater.Fields("opp20").Value) = False Then FieldData(Counter) = rsMater.Fields("opp20").Value
                        Counter = Counter + 1
                    End If

                    ' AddRecordListView receives the filled row, three fixed numbers and the row's
                    ' mastercode2.
                    Call AddRecordListView(MastList, FieldData, 0, 1, 1, 1, rsMater.Fields("masterCode2").Value)
                    itmlistItem = New System.Windows.Forms.ListViewItem(FieldData)
                    ' The Tag stores voucher code, voucher type and series code, each followed by
                    ' a semicolon. For example, code 1234 in series 7 gives "1234;40;7;", because
                    ' the query allows only vchtype 40.
                    itmlistItem.Tag = rsMater.Fields("Vchcode").Value & ";" & rsMater.Fields("Vchtype").Value & ";" & rsMater.Fields("vseries").Value & ";"
                    MastList.Items.Add(itmlistItem)
                End If
                ' Runs after the abort check has passed. An abort exits the loop without moving
                ' further.
                rsMater.MoveNext()
            Loop
            ' The recordset is opened and closed only on the build path.
            rsMater.Close()
        End If


        ' Runs on both paths, including the stop path where BeginUpdate was not called.
        MastList.EndUpdate()

        ' Both flags end as True whether the report finished, was aborted or was skipped. The
        ' progress bar is hidden here, so showing it is left to the caller.
        gCompInfo.tmpentercnt = True

        gCompInfo.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
