' Builds a statement in the list view from vchitemref rows with vchtype 11 and rectype 12. Each
' row is paired with an adjusting row of vchtype 9 that shares its refcode. One query fetches the
' source rows in date order, filtered by the party mode in ReportFilters(0). For each source row a
' second query looks up the adjustment, and ten cells go into the list. ReportReload (passed
' ByRef) and the refresh check box decide whether the list is rebuilt, and the shared flags
' tmpentercnt and reportAbort are set True at the end of every call.
Imports System.Math


Partial Public Class MixReport2
    Public Sub loadJobChargesChallansSaleSStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is checked and a load has already run, the current rows are kept and
        ' nothing is cleared or queried; control falls through to the common reset after the If.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is passed ByRef, so the caller sees that a load has run, and the next
            ' call with refresh checked takes the branch above.
            ReportReload = True
            LableHading.Text = "Job Work for Sale Satement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            reset_Label_FirstHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            reset_Label_FirstHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
            '...Declaration Statemets
            Dim SSQL, Head1, Head2, Head3, Temp As String
            Dim RSFooterMast As New ADODB.Recordset
            Dim MRow(40) As String '.....Master Row
            Dim Mitems As ListViewItem
            Dim RowCnt As Integer
            Dim AmtColTotal As Boolean

            Dim No_More_Adj As Boolean
            Dim ItemInsert As Boolean

            '....Current Col For Inserting Values
            Dim ColCnt As Integer

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            MastList.BeginUpdate()

            '...Add Query for Master Report Here


            SSQL = "select * ,(select Top 1 Mastercode1 from tran2 where Tran2.vchcode = vchitemref.vchcode and Tran2.Srno = vchitemref.itemsrno and tran2.trantype =1 ) as VICode from vchitemref where  " & _
                "   dated>=" & FormatDateTime(ReportFilters(3), Microsoft.VisualBasic.DateFormat.GeneralDate) & _
                "  and dated<=" & FormatDateTime(ReportFilters(4), Microsoft.VisualBasic.DateFormat.GeneralDate) & " " & _
                " and  vchtype = 11 and   rectype in (12) "

            ' ReportFilters is read by position: 0 is the party mode, 1 goes to myChildList for
            ' GROUP, 2 names the party for ONE or the category for CATEGORY, and 3 and 4 are
            ' inclusive date bounds. Any mode other than these five adds no party condition, the
            ' same as ALL.
            Select Case ReportFilters(0)
                Case "ALL"
                    SSQL += ""
                Case "GROUP"
                    SSQL += " and PartyCode in (select code from master1 where mastertype=2 and parentgrp in (" & myChildList(ReportFilters(1), False) & "-1))"
                Case "ONE"
                    SSQL += " and PartyCode = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
                Case "SELECTED"
                    ' SELECTED splices the code list held in AppGlobals.TempSelectedAccount into
                    ' the in-list as it stands.
                    SSQL += " and PartyCode in (" & AppGlobals.TempSelectedAccount & ")"
                Case "CATEGORY"
                    SSQL += " and PartyCode in(select mastercode from mastercategory where catecode in (" & _
                             MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))"
            End Select

            '....order by
            SSQL += "  order by dated,vchno,vchcode "

            RSFooterMast = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
            RecCnt = 1


            Dim RPT_CNT As Integer = 0

            Dim insertNar As Boolean
            Dim StrNar As String
            Dim RowFgColor As Color
            Dim ASsqL As String
            Dim ARS As New ADODB.Recordset
            AmtColTotal = False
            '...Loop Until EOF
            Dim COLADD As Long

            While RSFooterMast.EOF = False
                ' This method only ever sets reportAbort to True, at the end, so it must be False
                ' on entry for any row to be listed.
                If AppGlobals.reportAbort Then Exit While

                ' RecCnt starts at 1, so the bar reaches 100 on the last record; with 4 records it
                ' shows 25, 50, 75 and 100.
                PrgressBar.Value = (RecCnt / RSFooterMast.RecordCount) * 100
                RecCnt += 1

                '.... Stuff " " Till Number of Colmns 
                For x = 0 To 39
                    ' Clearing slots 0 to 39 removes every value left by the previous record; a
                    ' row writes at most slots 0 to 9.
                    MRow(x) = ""
                Next

                ' RPT_CNT is the next cell to fill, and its order must follow the ten column
                ' headers added above.
                RPT_CNT = 0
                MRow(RPT_CNT) = Trim(RSFooterMast.Fields("Vchno").Value)
                RPT_CNT += 1

                MRow(RPT_CNT) = Format(RSFooterMast.Fields("dated").Value, "dd-MM-yyyy")
                RPT_CNT += 1

                MRow(RPT_CNT) = MasterData.Vchtype2ShortName(RSFooterMast.Fields("Vchtype").Value)
                RPT_CNT += 1

                MRow(RPT_CNT) = MasterData.MasterCode2Name(RSFooterMast.Fields("VICode").Value)
                RPT_CNT += 1

                MRow(RPT_CNT) = FormatDecimal(RSFooterMast.Fields("Mainqty").Value, 2)
                RPT_CNT += 1

                ASsqL = "select * from vchitemref where vchtype  = 9 and rectype  = 12 and  refcode = " & RSFooterMast.Fields("Refcode").Value & ""

                ARS = QueryExecutor.RunSqlQueryReturn(ASsqL, 1)

                ' Only the first matching record is read, so further adjustments for the same
                ' refcode are not shown. With no match, cells 5 to 9 stay blank.
                If ARS.RecordCount > 0 Then

                    MRow(RPT_CNT) = Trim(ARS.Fields("Vchno").Value)
                    RPT_CNT += 1

                    MRow(RPT_CNT) = Format(ARS.Fields("dated").Value, "dd-MM-yyyy")
                    RPT_CNT += 1

                    MRow(RPT_CNT) = MasterData.Vchtype2ShortName(ARS.Fields("Vchtype").Value)
                    RPT_CNT += 1

                    MRow(RPT_CNT) = MasterData.MasterCode2Name(ARS.Fields("itemCode").Value)
                    RPT_CNT += 1

                    ' The adjustment quantity is negated for display, so a stored -20 shows as 20.
                    MRow(RPT_CNT) = FormatDecimal(ARS.Fields("Mainqty").Value * -1, 2)
                    RPT_CNT += 1
                End If
                ' The same MRow array also feeds the red ListViewItem with Tag 0 built below.
                AddListItemArray(MastList, MRow, item_rightborder.None, 1, 1, 1, RSFooterMast.Fields("Itemcode").Value)

                Mitems = New ListViewItem(MRow)
                Mitems.Tag = 0
                Mitems.ForeColor = Color.Red
                MastList.Items.Add(Mitems)

                RSFooterMast.MoveNext()

            End While
        End If

        ' This runs after both branches, so the flag resets and the hidden progress bar happen on
        ' a full load, on abort and on the refresh skip.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub

    End Sub

End Class
