' Three loaders fill a ListView with account, item or contact master records, and a helper turns a
' series name into a list of codes. Each loader returns early when RefreshReport is checked and a
' load has already happened. Otherwise it rebuilds the columns and builds a SQL query, adding a
' condition for each ReportFilters flag set to "Y". It runs the query through
' AppGlobals.RunSqlQueryReturn and adds one row per record, moving the progress bar and adding to
' the footer totals as it goes. At the end it sets tmpentercnt and reportAbort to True and hides
' the progress bar.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D.GraphicsPath
Imports System.Drawing.Text
Imports ADODB
Imports System.Data.SQLite
Partial Public Class MixReport3

    ''' <summary>
    ''' Collects the codes of mastertype 21 records whose v1 equals mastmst, filtered by name unless
    ''' "--All Series--" is given. Each code is followed by " , ", so codes 4 and 9 give "4 , 9 , ".
    ''' With no matching rows the result stays Nothing.
    ''' </summary>
    Private Function MasterNameGroup(ByVal mast_name As String, ByVal mastmst As Integer) As Object
        Dim returnval As Object
        Dim mastrs As New ADODB.Recordset
        Dim sql As String
        sql = "Select code from master1 where mastertype = 21 and v1 = " & mastmst
        ' Doubling apostrophes keeps a name such as O'Neil inside one SQL literal. The Trim means
        ' a padded "--All Series--" also skips the name filter.
        If mast_name.Trim <> "--All Series--" Then sql &= " and ([Name] = '" & Replace(mast_name, "'", "''") & "' )"
        mastrs = AppGlobals.RunSqlQueryReturn(sql, 1)
        If mastrs.RecordCount > 0 Then
            While mastrs.EOF = False
                ' returnval starts as Nothing, and the & operator treats Nothing as an empty
                ' string, so the first code needs no special case.
                returnval &= mastrs(0).Value & " , "
                mastrs.MoveNext()
            End While
        End If
        Return returnval
    End Function


    ''' <summary>
    ''' Lists ledger masters (mastertype 2) with their group name, their opening amount from v12 and
    ''' their latest balamt2 from TB_AccountLedger. Flags at ReportFilters(0), (2), (3) and (4) use
    ''' the values at (5) to (8). Flag (1) filters the opening amount using the operator at (9) and
    ''' the number at (10). Flag (11) filters the balance using (12) and (13).
    ''' </summary>
    Public Sub LoadQuickSearchAccMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rec As Integer

        ' A second call while RefreshReport is checked does not reload the list. It only makes the
        ' same flag and progress-bar reset as a finished load.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Setting this flag makes the next call return early while RefreshReport stays checked.
        ReportReload = True
        LableHading.Text = "Search On Account Master"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.Columns.Add("Account Name", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Group", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Bal. Dr.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Opening Bal. Cr.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Bal. Dr.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Bal. Cr.", 150, HorizontalAlignment.Right)

        getrptfmt("SearchOnAccMaster", MastList)
        Dim sq As String = ""
        Dim mastrs As New ADODB.Recordset

        Dim opamt As Double = 0
        Dim balamt As Double = 0

        ' Eleven slots exist, but only the first six are cleared for each row. The unused slots
        ' stay Nothing in every ListViewItem.
        Dim tmpval(10) As String
        Dim item As ListViewItem
        Dim sno As Integer = 0

        ' The derived table works out pname through a nested lookup of the parent group, and takes
        ' balance from the TB_AccountLedger row with the latest date. Master-column filters go
        ' inside the derived table. The amount filters go outside on alias v, because opamt and
        ' balance exist as names only after it.
        sq = " select MasterType,code,name,pname,opamt,balance from ( select MasterType , code, name, (select name from master1 as m where code = (select ParentGrp from master1 as m1 where code = master1.code)) as pname,v12 as opamt, (select top 1 balamt2 from TB_AccountLedger as tb where master1.code = tb.MasterCode1 order by tb.date desc ) as balance "
        sq &= " from master1 where mastertype= 2 "
        If ReportFilters(0) = "Y" Then
            ' The text returned by GroupNamesToCodes is followed directly by -1. This keeps the IN
            ' list complete when it is empty or ends in a separator, as in "4 , 9 , -1".
            sq &= " and parentgrp In(" & GroupNamesToCodes(ReportFilters(5), False) & "-1) "
        End If
        If ReportFilters(2) = "Y" Then
            sq &= " and v18 = " & MasterService.MasterName2Code(ReportFilters(6), 114, 0)
        End If
        If ReportFilters(3) = "Y" Then
            sq &= " and v19 = " & MasterService.MasterName2Code(ReportFilters(7), 56, 0)
        End If
        If ReportFilters(4) = "Y" Then
            sq &= " and v20 = " & MasterService.MasterName2Code(ReportFilters(8), 55, 0)
        End If

        ' The constant true condition lets every optional amount filter below begin with "and".
        sq &= " )as v  where  1=1   "

        If ReportFilters(1) = "Y" Then
            If ReportFilters(9) = "Equal To" Then
                ' CDbl throws if the filter value is not numeric, so the query is never run with a
                ' bad number.
                sq &= "  and v.opamt = " & CDbl(ReportFilters(10))
            ElseIf ReportFilters(9) = "Greater Then" Then
                ' Only "Greater Then" compares the absolute value: an opening of -500 passes a
                ' threshold of 300. "Equal To" and "Lower Then" compare the signed value, so -500
                ' also passes "Lower Then" 300.
                sq &= "  and iif( v.opamt<0, v.opamt*-1, v.opamt) > " & CDbl(ReportFilters(10))
            ElseIf ReportFilters(9) = "Lower Then" Then
                sq &= "  and v.opamt < " & CDbl(ReportFilters(10))
            End If
        End If

        If ReportFilters(11) = "Y" Then
            If ReportFilters(12) = "Equal To" Then
                sq &= "  and v.balance = " & CDbl(ReportFilters(13))
            ElseIf ReportFilters(12) = "Greater Then" Then
                sq &= "  and iif( v.balance<0, v.balance*-1, v.balance) > " & CDbl(ReportFilters(13))
            ElseIf ReportFilters(12) = "Lower Then" Then
                sq &= "  and v.balance < " & CDbl(ReportFilters(13))
            End If
        End If

        mastrs = AppGlobals.RunSqlQueryReturn(sq, 1)

        ' Repainting of the list is held until EndUpdate, after the loop.
        MastList.BeginUpdate()
        rec = 1
        ' This guard keeps the progress division below from dividing by a zero RecordCount.
        If mastrs.RecordCount > 0 Then
            While mastrs.EOF = False
                ' reportAbort must be False on entry, or the loop stops before the first row. The
                ' routine itself sets it to True when it finishes.
                If reportAbort Then Exit While
                ' rec starts at 1, so four records move the bar through 25, 50, 75 and 100.
                PrgressBar.Value = CInt(rec / mastrs.RecordCount * 100)
                rec += 1
                tmpval(0) = ""
                tmpval(1) = ""
                tmpval(2) = ""
                tmpval(3) = ""
                tmpval(4) = ""
                tmpval(5) = ""
                opamt = 0
                balamt = 0

                If IsDBNull(mastrs("name").Value) = False Then tmpval(0) = mastrs("name").Value
                If IsDBNull(mastrs("pname").Value) = False Then tmpval(1) = mastrs("pname").Value
                If IsDBNull(mastrs("opamt").Value) = False Then opamt = mastrs("opamt").Value
                If IsDBNull(mastrs("balance").Value) = False Then balamt = mastrs("balance").Value

                ' Negative amounts go to the Dr columns (2 and 4) and positive amounts to the Cr
                ' columns (3 and 5). A zero fills neither column and adds nothing to the totals.
                ' For example, an opamt of -250 shows 250 under Opening Bal. Dr.
                If opamt < 0 Then
                    tmpval(2) = FormatAmount(opamt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Each Throw_Total_Footer slot matches its column index. A blank slot is set
                    ' to 0 first, because CDbl cannot convert an empty string. The running total
                    ' is stored as a formatted string, so it is rounded to CurrencyDecimalPlace
                    ' after every row.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + (opamt * -1)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If opamt > 0 Then
                    tmpval(3) = FormatAmount(opamt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatAmount((CDbl(Throw_Total_Footer(3)) + opamt), DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If balamt < 0 Then
                    tmpval(4) = FormatAmount(balamt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatAmount((CDbl(Throw_Total_Footer(4)) + (balamt * -1)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If balamt > 0 Then
                    tmpval(5) = FormatAmount(balamt, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = FormatAmount((CDbl(Throw_Total_Footer(5)) + (balamt)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                item = New ListViewItem(tmpval)
                ' The tag holds the code and the master type separated by semicolons, for example
                ' "57;2;".
                item.Tag = mastrs("code").Value & ";" & mastrs("MasterType").Value & ";"
                MastList.Items.Add(item)
                mastrs.MoveNext()
            End While
        End If

        MastList.EndUpdate()
        ' These flags are set on both the normal path and the early-return path. DoEvents lets the
        ' hidden progress bar and the filled list repaint before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists item masters (mastertype 6). The opening quantity comes from MasterOpnItem v1, and the
    ''' unit name comes through v8. Closing is the BalQty of the latest TB_StockLedger row with
    ''' mastercode2 = 0. Left joins keep items that have no opening row or no unit. Filter values
    ''' are at ReportFilters(4) to (6). The opening-quantity operator is at (7) and its number at
    ''' (8).
    ''' </summary>
    Public Sub LoadQuickSearchItemMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rec As Integer

        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Search On Item Master"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Qty ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Qty", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Right)
        getrptfmt("SearchOnItemMaster", MastList)


        Dim opqty As Double = 0
        Dim balqty As Double = 0
        Dim sq As String = ""
        Dim mastrs As New ADODB.Recordset
        Dim tmpval(10) As String
        Dim item As ListViewItem

        sq = "   SELECT  m.MasterType,m.t5, m.code, m.ParentGrp,m.name as namee, moi.v1 AS op,u.name AS units ,"
        sq &= " (select  top 1 tb.BalQty from TB_StockLedger as tb where tb.MasterCode1 = m.Code and tb.mastercode2 = 0 order by tb.date desc) as closing"
        sq &= " FROM(( master1 AS m LEFT JOIN MasterOpnItem AS moi    ON moi.MasterCode1 = m.Code)"
        sq &= " LEFT JOIN master1 AS u  ON u.code = m.v8) WHERE m.mastertype = 6 "

        If ReportFilters(0) = "Y" Then
            ' This uses the same trailing -1 pattern as the account loader, here after the text
            ' returned by Xcxp.
            sq &= " and m.parentgrp in (" & Xcxp(ReportFilters(4)) & "-1) "
        End If
        If ReportFilters(2) = "Y" Then
            sq &= " and m.v40 = " & MasterService.MasterName2Code(ReportFilters(5), 25, 0)
        End If
        If ReportFilters(3) = "Y" Then
            sq &= " and m.t5 = " & Xcd(ReportFilters(6))
        End If

        If ReportFilters(1) = "Y" Then
            If ReportFilters(7) = "Equal To" Then
                ' A missing opening row counts as 0, so "Equal To" 0 also matches items with no
                ' MasterOpnItem record.
                sq &= " and iif (moi.v1 is null ,0,moi.v1) = " & CDbl(ReportFilters(8))
            ElseIf ReportFilters(7) = "Greater Then" Then
                sq &= " and iif (moi.v1 is null ,0,moi.v1)  > " & CDbl(ReportFilters(8))
            ElseIf ReportFilters(7) = "Lower Then" Then
                sq &= " and iif (moi.v1 is null ,0,moi.v1)  < " & CDbl(ReportFilters(8))
            End If
        End If

        mastrs = AppGlobals.RunSqlQueryReturn(sq, 1)
        rec = 1
        If mastrs.RecordCount > 0 Then
            While mastrs.EOF = False
                If reportAbort Then Exit While
                PrgressBar.Value = CInt(rec / mastrs.RecordCount * 100)
                rec += 1
                tmpval(0) = ""
                tmpval(1) = ""
                tmpval(2) = ""
                tmpval(3) = ""
                tmpval(4) = ""
                tmpval(5) = ""
                opqty = 0
                balqty = 0

                If IsDBNull(mastrs("op").Value) = False Then opqty = mastrs("op").Value
                If IsDBNull(mastrs("closing").Value) = False Then balqty = mastrs("closing").Value
                If IsDBNull(mastrs("namee").Value) = False Then tmpval(0) = mastrs("namee").Value
                ' Both branches write the absolute value into one column. Unlike the account
                ' loader, a zero shows a formatted zero, and footer 1 adds up magnitudes: openings
                ' of -3 and 5 give a total of 8.
                If opqty < 0 Then
                    tmpval(1) = FormatAmount(opqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = FormatAmount((CDbl(Throw_Total_Footer(1)) + (opqty * -1)), DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    tmpval(1) = FormatAmount(opqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = FormatAmount((CDbl(Throw_Total_Footer(1)) + (opqty)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                ' Closing quantities follow the same absolute-value rule and add up into footer 2.
                ' The Unit column has no total.
                If balqty < 0 Then
                    tmpval(2) = FormatAmount(balqty * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + (balqty * -1)), DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    tmpval(2) = FormatAmount(balqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + (balqty)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If IsDBNull(mastrs("units").Value) = False Then tmpval(3) = mastrs("units").Value
                item = New ListViewItem(tmpval)
                item.Tag = mastrs("code").Value & ";" & mastrs("MasterType").Value & ";"
                MastList.Items.Add(item)
                mastrs.MoveNext()
            End While
        End If
        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists contact masters (MasterType 109) with these columns: group name from ParentGrp,
    ''' department name from v14, organization from t22 and mobile from t18. The filter values are
    ''' at ReportFilters(5) to (9). No amounts are shown and no footer totals change.
    ''' </summary>
    Public Sub LoadQuickSearchContactMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rec As Integer

        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Search On Contact Master"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        MastList.Columns.Add("Contact Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Department", 230, HorizontalAlignment.Left)
        MastList.Columns.Add("Organization", 230, HorizontalAlignment.Left)
        MastList.Columns.Add("Mobile", 120, HorizontalAlignment.Left)

        getrptfmt("SearchOnContactMaster", MastList)
        Dim sq As String = ""
        Dim mastrs As New ADODB.Recordset
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim tmpval(10) As String
        Dim item As ListViewItem
        sq = " select MasterType,code,name,(select name from master1 where code = m1.ParentGrp)as pname,(select name from master1 where code = m1.v14)as dep,t22 as org,t18 as mno from " & _
        " master1 as m1 where MasterType = 109"

        If ReportFilters(0) = "Y" Then
            ' The group filter uses the single code returned for a type-110 name, so no -1 is
            ' needed here.
            sq &= " and parentgrp In(" & MasterService.MasterName2Code(ReportFilters(5), 110, 0) & ") "
        End If
        If ReportFilters(1) = "Y" Then
            ' The organization filter compares the t22 text with Xcd applied to the entered value.
            sq &= " and m1.T22= " & Xcd(ReportFilters(6))
        End If

        If ReportFilters(2) = "Y" Then
            sq &= " and m1.v14 = " & MasterService.MasterName2Code(ReportFilters(7), 112, 0)
        End If
        If ReportFilters(3) = "Y" Then
            sq &= " and v18 = " & MasterService.MasterName2Code(ReportFilters(8), 114, 0)
        End If
        If ReportFilters(4) = "Y" Then
            sq &= " and v19 = " & MasterService.MasterName2Code(ReportFilters(9), 56, 0)
        End If

        mastrs = AppGlobals.RunSqlQueryReturn(sq, 1)
        rec = 1
        If mastrs.RecordCount > 0 Then
            While mastrs.EOF = False
                If reportAbort Then Exit While
                PrgressBar.Value = CInt(rec / mastrs.RecordCount * 100)
                rec += 1
                tmpval(0) = ""
                tmpval(1) = ""
                tmpval(2) = ""
                tmpval(3) = ""
                tmpval(4) = ""
                tmpval(5) = ""
                If IsDBNull(mastrs("name").Value) = False Then tmpval(0) = mastrs("name").Value
                If IsDBNull(mastrs("pname").Value) = False Then tmpval(1) = mastrs("pname").Value
                If IsDBNull(mastrs("dep").Value) = False Then tmpval(2) = mastrs("dep").Value
                If IsDBNull(mastrs("org").Value) = False Then tmpval(3) = mastrs("org").Value
                If IsDBNull(mastrs("mno").Value) = False Then tmpval(4) = mastrs("mno").Value
                item = New ListViewItem(tmpval)
                MastList.Items.Add(item)
                ' The tag is set after the item is added. Because the list holds the same
                ' ListViewItem object, it still sees the tag.
                item.Tag = mastrs("code").Value & ";" & mastrs("MasterType").Value & ";"
                mastrs.MoveNext()
            End While
        End If
        ' The ending matches the other loaders: the flags are set to True, the progress bar is
        ' hidden, and pending UI messages are processed.
        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub

 
End Class
