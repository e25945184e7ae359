' Fills a ListView with the on-account entries of the account named in ReportFilters(0), for the
' dates in ReportFilters(1) and ReportFilters(2). LoadOnEnterOnAccountEntries either only raises
' the abort flags, when RefreshReport is checked and ReportReload is already true, or rebuilds the
' columns, header labels and rows. For each matching master1 row it first adds an opening row
' built from v12 and the MasterOpening amounts with vchcode 0. It then adds one row per voucher
' from tran2, showing the voucher's summed v8 and its MasterOpening amount. Each row's Tag packs
' three semicolon-separated codes, and the rebuild path ends by setting ReportOptions.tmpentercnt
' and reportAbort and hiding the progress bar.
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Threading.Timer
Imports System.Resources
Partial Public Class AccRepModule


    Public Sub LoadOnEnterOnAccountEntries(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Both conditions must hold to skip the rebuild; the else branch sets ReportReload to
        ' true, so the next call with the box checked takes this short path and only sets the
        ' flags.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "On AccountEntries"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            InitializeLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 120)
            MastList.Columns.Add("Type", 120)
            MastList.Columns.Add("Vch No", 120)
            MastList.Columns.Add("Tran. Amt", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Ref. Amt", 200, HorizontalAlignment.Right)

            ' Runs after the five default columns exist, under the key for this report.
            RefreshGridFromXMLConfig("OnEnterOnAccountEntries", MastList)
            Dim Zalretro(6) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            InitializeLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Dates use Datetoproduction only when the company date type equals DateFormatTag;
            ' otherwise they are plain dd-MM-yyyy.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header3.Text = "From : " & Datetoproduction(ReportFilters.Item(1)) & " To : " & Datetoproduction(ReportFilters.Item(2))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(0)
            Dim qrystring As String
            ' bbopn sums only the MasterOpening amounts with vchcode 0, which are opening amounts
            ' not tied to a voucher; the master code comes from the account name in
            ' ReportFilters(0), and only rows with b1 = -1 are read.
            qrystring = " select name,code,v12,(select sum(amount) from masteropening where mastercode=master1.code  and vchcode=0) as bbopn "
            qrystring += " from master1 where b1=-1 and code =" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(qrystring, 1)
            Dim Totalsbalance As Double
            Dim masteropnbal, openingbalance As Double
            Dim subtosub As String
            While Not rs.EOF
                ' Amounts are reset for each master row so that a null field reads as zero instead
                ' of keeping the previous row's value.
                Totalsbalance = 0 : masteropnbal = 0 : subtosub = ""
                Zalretro(0) = "" : Zalretro(1) = "" : Zalretro(2) = "" : Zalretro(3) = "" : Zalretro(4) = ""
                Totalsbalance = 0
                If Not IsDBNull(rs.Fields("v12").Value) Then Totalsbalance = rs.Fields("v12").Value
                masteropnbal = 0
                If Not IsDBNull(rs.Fields("bbopn").Value) Then masteropnbal = rs.Fields("bbopn").Value
                Totalsbalance = FormatAmount(Totalsbalance, 2)
                masteropnbal = FormatAmount(masteropnbal, 2)
                openingbalance = 0
                ' The opening row appears only when the two amounts don't cancel: v12 = -150 with
                ' bbopn = 50 gives 100 and a row, while v12 = -50 with bbopn = 50 gives 0 and no
                ' row.
                openingbalance = Totalsbalance + masteropnbal
                If openingbalance <> 0 Then

                    ' The opening row always uses the books-from date in dd-MM-yyyy, whatever the
                    ' company date type.
                    Zalretro(0) = Format(ReportOptions.Comp_BooksFrom, "dd-MM-yyyy")
                    Zalretro(1) = "Opn"
                    Zalretro(2) = ""
                    ' The two columns read signs in opposite ways: in Tran. Amt a negative value
                    ' is Dr., while in Ref. Amt a positive value is Dr. For example, -150 becomes
                    ' 150 Dr. and 50 becomes 50 Dr.
                    If Totalsbalance < 0 Then
                        Zalretro(3) = FormatAmount(Totalsbalance * -1, 2) & " Dr."
                    Else
                        Zalretro(3) = FormatAmount(Totalsbalance, 2) & " Cr."
                    End If
                    If masteropnbal > 0 Then
                        Zalretro(4) = FormatAmount(masteropnbal, 2) & " Dr."
                    Else
                        Zalretro(4) = FormatAmount((masteropnbal * -1), 2) & " Cr."
                    End If
                    Dim lv As New Windows.Forms.ListViewItem(Zalretro)
                    ' An opening row is tagged with the master code followed by two zeros, where a
                    ' voucher row carries its vchcode, seriescode and vchtype.
                    lv.Tag = rs.Fields("code").Value & ";" & 0 & ";" & 0 & ";"
                    MastList.Items.Add(lv)
                End If

                Dim tran2qry As String
                ' The inner query sums v8 per voucher for this master and adds BBAmt, the
                ' MasterOpening amount of that voucher for this master. The outer query groups by
                ' the same keys, so tmat and bamt come out once per voucher.
                tran2qry = "select dated,vchno,seriescode,vchtype,vchcode,sum(TranAmt) as tmat,sum(BBAmt) as bamt"
                tran2qry += " ,(sum(TranAmt)+sum(BBAmt)) as m from ("
                tran2qry += " select dated,vchno,seriescode,vchtype,vchcode ,sum(v8) as TranAmt "
                tran2qry += " ,(select distinct vchcode from MasterOpening where vchcode=tran2.vchcode) as masteropn"
                tran2qry += " ,(select sum(amount) from MasterOpening where vchcode=tran2.vchcode and mastercode=" & rs.Fields("code").Value & ") as BBAmt"
                tran2qry += " from tran2 where mastercode1=" & rs.Fields("code").Value & ""
                ' Both date bounds are inclusive, and each is formatted by FormatDateLiteral from
                ' the filter values.
                tran2qry += " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "
                tran2qry += " group by dated,vchno,seriescode,vchtype,vchcode"
                tran2qry += " ) as v   group by dated,vchno,seriescode,vchtype,vchcode  "
                Dim rs2 As New ADODB.Recordset
                rs2 = QueryExecutor.RunSqlQueryReturn(tran2qry, 1)
                ProgressCounter = 1
                ' This check keeps the progress division below from dividing by zero when the
                ' account has no vouchers in range.
                If rs2.RecordCount > 0 Then
                    While Not rs2.EOF
                        Totalsbalance = 0 : masteropnbal = 0 : subtosub = ""
                        ' As soon as reportAbort is true, both recordsets are closed and the
                        ' method returns, leaving the rows added so far in the list.
                        If ReportOptions.reportAbort Then rs2.Close() : rs.Close() : Exit Sub
                        ' The progress value restarts for each master row; with 4 vouchers it goes
                        ' 25, 50, 75, 100.
                        PrgressBar.Value = (ProgressCounter / rs2.RecordCount) * 100 : ProgressCounter += 1
                        Zalretro(0) = "" : Zalretro(1) = "" : Zalretro(2) = "" : Zalretro(3) = "" : Zalretro(4) = ""

                        Totalsbalance = 0
                        If Not IsDBNull(rs2.Fields("tmat").Value) Then Totalsbalance = rs2.Fields("tmat").Value
                        masteropnbal = 0
                        If Not IsDBNull(rs2.Fields("bamt").Value) Then masteropnbal = rs2.Fields("bamt").Value
                        Totalsbalance = FormatAmount(Totalsbalance, 2)
                        masteropnbal = FormatAmount(masteropnbal, 2)
                        openingbalance = 0
                        openingbalance = Totalsbalance + masteropnbal
                        ' A voucher whose transaction amount and opening amount cancel to zero is
                        ' left out, following the same rule as the opening row.
                        If openingbalance <> 0 Then
                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                Zalretro(0) = Datetoproduction(rs2.Fields("dated").Value)
                            Else
                                Zalretro(0) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            ' Voucher type 0 is shown as Opn; any other type is turned into its
                            ' short name through MasterData.
                            If rs2.Fields("vchtype").Value = 0 Then
                                Zalretro(1) = "Opn"
                            Else
                                Zalretro(1) = MasterData.Vchtype2ShortName(rs2.Fields("vchtype").Value)
                            End If
                            If Not IsDBNull(rs2.Fields("vchno").Value) Then Zalretro(2) = Trim(rs2.Fields("vchno").Value)

                            If Totalsbalance < 0 Then
                                Zalretro(3) = FormatAmount(Totalsbalance * -1, 2) & " Dr."
                            Else
                                Zalretro(3) = FormatAmount(Totalsbalance, 2) & " Cr."
                            End If
                            If masteropnbal > 0 Then
                                Zalretro(4) = FormatAmount(masteropnbal, 2) & " Dr."
                            Else
                                Zalretro(4) = FormatAmount((masteropnbal * -1), 2) & " Cr."
                            End If
                            Dim lv As New Windows.Forms.ListViewItem(Zalretro)
                            ' The Tag keeps vchcode, seriescode and vchtype, each followed by a
                            ' semicolon, so the row can be linked back to its voucher.
                            lv.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("seriescode").Value & ";" & rs2.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lv)
                        End If
                        rs2.MoveNext()
                    End While


                End If
                rs2.Close()
                rs.MoveNext()

            End While
            rs.Close()
            ' These flags are set after a full load as well as on the short path, so any row loop
            ' that checks reportAbort stops on its next row.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
