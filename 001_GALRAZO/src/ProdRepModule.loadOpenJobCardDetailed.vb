' Builds the "Job Card Status" report in a ListView. It reads each voucher of type 42 in a date
' range, decides whether that card is Pending, Working or Complete, and adds one row per card,
' with optional green parameter rows beneath it. loadOpenJobCardDetailed drives the whole process:
' ReportHead and DateHead set up the headings, objGPack.RunSqlQueryReturn supplies every
' recordset, and objInvSetting decides which optional columns and parameter counts apply.
' ReportFilters carries the from and to dates at 0 and 1, the unit choice at 2, and "Y" flags at 3
' and 4. The columns added before the loop must match the order in which each row fills Arr.
Imports ADODB
Imports System.Data.SqlClient

Imports VB = Microsoft.VisualBasic
Partial Public Class ProdRepModule



    ''' <summary>
    ''' Fills MastList and the header and footer labels for the job card status report. ReportReload
    ''' and Throw_Total_Footer are passed ByRef, so the caller sees the loaded flag and the running
    ''' quantity total after the call.
    ''' </summary>
    Public Sub loadOpenJobCardDetailed(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const strLongDateType As String = CompanyDateTypeAD
        Dim tmprcnt As Long
        ' When the refresh box is ticked and the report is already loaded, nothing is rebuilt. The
        ' same completion flags as the normal end are set and the bar is hidden, so the existing
        ' rows stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then 'Save Report
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        End If

        ' Marking the report as loaded here sends the next call with the refresh box ticked down
        ' the early exit above.
        ReportReload = True

        LableHading.Text = "Job Card Status"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        ReportHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
        ' At most one quantity and unit pair is added, chosen by the exact text of filter 2. Any
        ' other value adds none. The row code below makes the same three tests, so its cells line
        ' up with these headers.
        If ReportFilters(2) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Alternate" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Sub" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        ' The party column needs both the TagParty setting and filter 3 equal to "Y". The row code
        ' tests the same two conditions in the other order, which gives the same result.
        If objInvSetting.udtInvJobCardDet.TagParty = True Then
            If ReportFilters(3) = "Y" Then
                MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
            End If
        End If
        MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call DateHead("OpenJobCardDetailed", MastList)

        ' The long company date type goes through funcDateFormat. Any other type is printed as
        ' dd-MM-yyyy, and the row dates below follow the same rule.
        If AppGlobals.Comp_CompanyDateType = strLongDateType Then
            Lbl_Header5.Text = "Date From : " & funcDateFormat(CDate(ReportFilters(0))) & " To : " & funcDateFormat(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If


        ' Arr is the row buffer reused for every ListViewItem. A card row fills at most seven
        ' cells: three fixed, two for quantity and unit, party and status. Only slots 0 to 15 are
        ' blanked between rows.
        Dim Arr(40) As String
        Dim Lst As ListViewItem
        Dim ColCnt As Integer
        Dim MainQty As Double = 0
        Dim AltQty As Double = 0
        Dim SubQty As Double = 0

        ' Returns one row per voucher of type 42. The correlated subqueries turn the codes in V1,
        ' V5, V8, V11 and V12 into names from master1. rcc counts the tran1 rows whose JCrdVchcode
        ' is one of this card's refcodes in OpenJobCardRef. Both date bounds are inclusive, and
        ' rows are ordered by date, voucher number, then vchcode.
        Dim StrSql As String = "  select dated,vchno ,seriescode,vchtype,vchcode,"
        StrSql = StrSql & " (select name from master1 as m where m.code=tran1.v1) as partyname,"
        StrSql = StrSql & " (select name from master1 as m where m.code=tran1.v5) as item,"
        StrSql = StrSql & " V10 as mainqty,V17 as altqty,V22 as subqty,"
        StrSql = StrSql & " (select top 1 statustype from OpenJobCardRef as op where op.vchcode=Tran1.vchcode) as statustype1,"
        StrSql = StrSql & "  (select top 1 method from VchItemRef as v where v.refcode=tran1.vchcode) as method1,"
        StrSql = StrSql & "  (select sum(mainqty) from VchItemRef as v where v.refcode=tran1.vchcode and v.method in (1,2)) as pmq,"
        StrSql = StrSql & " (select name from Master1 where Master1.Code=Tran1.V8) as mainunit,"
        StrSql = StrSql & " (select name from Master1 where Master1.Code=Tran1.V11) as altunit,"
        StrSql = StrSql & " (select name from Master1 where Master1.Code=Tran1.V12) as subunit,"
        StrSql = StrSql & " ( select count(vchcode) from tran1 as t1 where t1.JCrdVchcode in (select refcode from OpenJobCardRef where vchcode=tran1.vchcode)) as rcc"
        StrSql = StrSql & " from tran1 where vchtype=42"
        StrSql = StrSql & " and dated >= " & funcCDate(CDate(ReportFilters(0)), 0, False) & " and dated <= " & funcCDate(CDate(ReportFilters(1)), 0, False) & " "
        StrSql = StrSql & " order by Dated,vchno,vchcode"

        Dim rsTrans As New ADODB.Recordset
        rsTrans = objGPack.RunSqlQueryReturn(StrSql, 1)

        Dim lvw As ListViewItem
        tmprcnt = 1
        Dim AltCnt As Integer
        Dim Pend As String = ""

        Do While Not rsTrans.EOF = True
            ' Checked once per card. Returning here keeps the rows already added and skips the
            ' completion steps at the end.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' tmprcnt starts at 1, so the first card already moves the bar. With 4 records the bar
            ' shows 25, 50, 75 and 100.
            PrgressBar.Value = (tmprcnt / rsTrans.RecordCount) * 100
            tmprcnt = tmprcnt + 1


            Arr(0) = ""
            Arr(1) = ""
            Arr(2) = ""
            Arr(3) = ""
            Arr(4) = ""
            Arr(5) = ""
            Arr(6) = ""
            Arr(7) = ""
            Arr(8) = ""
            Arr(9) = ""
            Arr(10) = ""
            Arr(11) = ""
            Arr(12) = ""
            Arr(13) = ""
            Arr(14) = ""
            Arr(15) = ""
            ' ColCnt is the next free cell in Arr. Each field below advances it even when the
            ' value is null, so a null leaves an empty cell instead of shifting later columns
            ' left.
            ColCnt = 0
            MainQty = 0
            AltQty = 0
            SubQty = 0
            Pend = ""

            ' For each card, this fetches every reference code linked to it in OpenJobCardRef.
            ' These references drive the completion test that sets AltCnt.
            StrSql = " select refcode  from OpenJobCardRef where   vchcode=" & rsTrans.Fields("vchcode").Value & "  "
            Dim rsChk As New ADODB.Recordset
            rsChk = objGPack.RunSqlQueryReturn(StrSql, 1)
            ' AltCnt starts at 1, meaning complete. It drops to 0 when a linked row has a false or
            ' zero Status, or when a reference has no tran1 row with nonzero JCrdRequire. Once it
            ' is 0, the next inner row jumps to LL2, so it never returns to 1. A card with no
            ' references at all keeps 1 and is reported as Complete.
            AltCnt = 1
            If rsChk.RecordCount > 0 Then
                Do While Not rsChk.EOF = True
                    StrSql = " select vchcode,(select Status  from JobCard where vchcode=tran1.vchcode) as ss from tran1  "
                    ' Each query covers one reference, whose refcode is placed in the IN list.
                    ' Only tran1 rows with JCrdRequire not equal to zero count.
                    StrSql = StrSql & " where JCrdVchcode in (" & rsChk.Fields("refcode").Value & ") and JCrdRequire <> 0 "
                    Dim rsChk1 As New ADODB.Recordset
                    rsChk1 = objGPack.RunSqlQueryReturn(StrSql, 1)
                    If rsChk1.RecordCount > 0 Then
                        Do While Not rsChk1.EOF = True
                            If AltCnt = 0 Then
                                GoTo LL2
                            Else
                                If AltCnt = 0 Then
                                Else
                                    ' A false or zero ss sets AltCnt to 0. Any other value sets it
                                    ' to 1.
                                    If rsChk1.Fields("ss").Value = False Then
                                        If rsChk1.Fields("ss").Value <> 0 Then
                                            AltCnt = 1
                                        Else
                                            AltCnt = 0
                                        End If
                                    Else
                                        AltCnt = 1
                                    End If
                                End If
                            End If
                            rsChk1.MoveNext()
                        Loop
                    Else
                        ' A reference with no qualifying tran1 rows also counts as unfinished.
                        AltCnt = 0
                    End If
                    rsChk.MoveNext()
                Loop
            End If
LL2:

            ' Complete requires AltCnt to still be 1. Otherwise rcc decides: null or zero linked
            ' rows gives Pending, and one or more gives Working. For example, rcc = 3 with AltCnt
            ' = 0 shows Working.
            If AltCnt = 0 Then
                If IsDBNull(rsTrans.Fields("rcc").Value) = True Then
                    Pend = "Pending"
                Else
                    If rsTrans.Fields("rcc").Value = 0 Then
                        Pend = "Pending"
                    End If
                    If rsTrans.Fields("rcc").Value > 0 Then
                        Pend = "Working"
                    End If
                End If
            Else
                Pend = "Complete"
            End If

            If IsDBNull(rsTrans.Fields("Dated").Value) = False Then
                If AppGlobals.Comp_CompanyDateType = strLongDateType Then
                    Arr(ColCnt) = funcDateFormat(CDate(rsTrans.Fields("Dated").Value)) 'Date
                Else
                    Arr(ColCnt) = Format(rsTrans.Fields("Dated").Value, "dd-MM-yyyy") 'Date
                End If
            End If
            ColCnt = ColCnt + 1

            If IsDBNull(rsTrans.Fields("VchNo").Value) = False Then
                Arr(ColCnt) = Trim(rsTrans.Fields("VchNo").Value)
            End If
            ColCnt = ColCnt + 1

            If IsDBNull(rsTrans.Fields("item").Value) = False Then
                Arr(ColCnt) = rsTrans.Fields("item").Value
            End If
            ColCnt = ColCnt + 1


            If ReportFilters(2) = "Main" Then
                If IsDBNull(rsTrans.Fields("mainqty").Value) = False Then
                    Arr(ColCnt) = funcFormatAmount(CDbl(rsTrans.Fields("mainqty").Value), 2)
                End If


                ' The quantity always lands in cell 3, so footer slot 3 holds the running total of
                ' the chosen quantity. A blank slot is seeded with 0 first. Each new sum passes
                ' through funcFormatAmount with 2 and is read back with CDbl on the next row. A
                ' slot holding the text for 10 plus a row quantity of 2.5 becomes the formatted
                ' text for 12.5.
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                If IsDBNull(rsTrans.Fields("mainqty").Value) = False Then
                    Throw_Total_Footer(ColCnt) = funcFormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTrans.Fields("mainqty").Value), 2)
                End If
                ColCnt = ColCnt + 1


                If IsDBNull(rsTrans.Fields("mainunit").Value) = False Then
                    Arr(ColCnt) = rsTrans.Fields("mainunit").Value
                End If
                ColCnt = ColCnt + 1
            End If

            ' Follows the same pattern as the Main branch, using altqty for the value and total
            ' and altunit for the next cell.
            If ReportFilters(2) = "Alternate" Then
                If IsDBNull(rsTrans.Fields("altqty").Value) = False Then
                    Arr(ColCnt) = funcFormatAmount(CDbl(rsTrans.Fields("altqty").Value), 2)
                End If

                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                If IsDBNull(rsTrans.Fields("altqty").Value) = False Then
                    Throw_Total_Footer(ColCnt) = funcFormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTrans.Fields("altqty").Value), 2)
                End If
                ColCnt = ColCnt + 1

                If IsDBNull(rsTrans.Fields("altunit").Value) = False Then
                    Arr(ColCnt) = rsTrans.Fields("altunit").Value
                End If
                ColCnt = ColCnt + 1
            End If

            ' Follows the same pattern for the sub quantity and subunit. The footer again uses
            ' slot 3, because all three branches start at the same ColCnt.
            If ReportFilters(2) = "Sub" Then
                If IsDBNull(rsTrans.Fields("subqty").Value) = False Then
                    Arr(ColCnt) = funcFormatAmount(CDbl(rsTrans.Fields("subqty").Value), 2)
                End If

                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                If IsDBNull(rsTrans.Fields("SubQty").Value) = False Then
                    Throw_Total_Footer(ColCnt) = funcFormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTrans.Fields("SubQty").Value), 2)
                End If
                ColCnt = ColCnt + 1

                If IsDBNull(rsTrans.Fields("subunit").Value) = False Then
                    Arr(ColCnt) = rsTrans.Fields("subunit").Value
                End If

                ColCnt = ColCnt + 1

            End If
            ' The party cell is filled only under the same two conditions that added its header. A
            ' null name leaves the cell empty but still takes its place.
            If ReportFilters(3) = "Y" Then
                If objInvSetting.udtInvJobCardDet.TagParty = True Then
                    If IsDBNull(rsTrans.Fields("partyname").Value) = False Then
                        Arr(ColCnt) = rsTrans.Fields("partyname").Value
                    End If
                    ColCnt = ColCnt + 1
                End If
            End If

            ' Status always goes in the last filled cell, matching the Status header added last.
            Arr(ColCnt) = Pend
            ColCnt = ColCnt + 1

            Lst = New ListViewItem(Arr)
            ' The Tag packs "OpenJobCardDetailed2", the from date, the to date, this card's
            ' vchcode and filters 4, 2 and 5, each followed by a semicolon. The parameter rows
            ' below get an identical key, so selecting either kind of row points to the same card.
            Lst.Tag = "OpenJobCardDetailed2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & rsTrans.Fields("vchcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(2) & ";" & ReportFilters(5) & ";"


            MastList.Items.Add(Lst)

            ' When filter 4 is "Y", each ItemParameterDetails row for this card is added as an
            ' extra green row directly under the card row.
            If ReportFilters(4) = "Y" Then
                StrSql = " select  Para1, Para2, Para3, Para4, Para5  from ItemParameterDetails where vchcode=" & rsTrans.Fields("vchcode").Value & "  "
                Dim rs As New ADODB.Recordset
                rs = objGPack.RunSqlQueryReturn(StrSql, 1)
                Do While rs.EOF = False
                    ' Aborting here returns at once, keeping the card and parameter rows already
                    ' added.
                    If AppGlobals.reportAbort = True Then Exit Sub
                    Arr(0) = ""
                    Arr(1) = ""
                    Arr(2) = ""
                    ' A NumberofParameter of 1 to 4 joins that many parameter names with " , "
                    ' into the Item Name cell. Any other value, including 0, joins all five. Only
                    ' the single-parameter text starts with a space.
                    If objInvSetting.udtInvParameterDet.NumberofParameter = 1 Then
                        Arr(2) = " " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para1").Value)
                    ElseIf objInvSetting.udtInvParameterDet.NumberofParameter = 2 Then
                        Arr(2) = "" & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para1").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para2").Value)
                    ElseIf objInvSetting.udtInvParameterDet.NumberofParameter = 3 Then
                        Arr(2) = "" & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para1").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para2").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para3").Value)
                    ElseIf objInvSetting.udtInvParameterDet.NumberofParameter = 4 Then
                        Arr(2) = "" & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para1").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para2").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para3").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para4").Value)
                    Else
                        Arr(2) = "" & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para1").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para2").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para3").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para4").Value) & " , " & objMasterFunc.MasterParameterCode2Name(rs.Fields("Para5").Value)
                    End If

                    ' Clearing the rest leaves the quantity, unit, party and status cells of a
                    ' parameter row blank. These rows add nothing to Throw_Total_Footer.
                    Arr(3) = ""
                    Arr(4) = ""
                    Arr(5) = ""
                    Arr(6) = ""
                    Arr(7) = ""
                    Arr(8) = ""
                    Arr(9) = ""
                    Arr(10) = ""
                    Arr(11) = ""
                    Arr(12) = ""
                    Arr(13) = ""
                    Arr(14) = ""
                    Arr(15) = ""
                    lvw = New ListViewItem(Arr)
                    lvw.Tag = "OpenJobCardDetailed2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & rsTrans.Fields("vchcode").Value & ";" & ReportFilters(4) & ";" & ReportFilters(2) & ";" & ReportFilters(5) & ";"
                    lvw.ForeColor = Color.Green
                    MastList.Items.Add(lvw)
                    rs.MoveNext()
                Loop
            End If

            rsTrans.MoveNext()
        Loop

        ' The normal end sets the same flags as the early exit, so both paths leave the caller in
        ' the same state apart from the rows shown.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Exit Sub
    End Sub

End Class
