' Fills the NRGP (Delivery) register with one grid row per tran2 line of vouchers whose tran1 row
' has vchtype 11 and matissrectype 5, within the chosen series and date range. Columns are built
' first, with optional GST/TIN and Mobile columns. A query is then built whose account clause
' depends on the selection mode in ReportFilters(0), and the header labels repeat the filters.
' Each row is laid out in MasterData by a running column index vv that must follow the same
' optional-column tests, and quantity and amount totals build up in Throw_Total_Footer at that
' index. The skip path and normal completion both end in the shared funcExit block.
Imports System.Data.SQLite

Partial Public Class ChallanRepModule

    Sub loadNonReturnableMaterialIssue(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                            ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TempRecordCnt As Long
        Dim MasterData() As String
        Dim MastLvItm As ListViewItem
        Dim vv As Integer
        Dim gg As Object
        Dim Sql As String
        Dim account As Long
        Dim TmpVchCode As Long
        Dim k As DateTime
        Dim xCnt As Integer
        Dim kk As Object


        ' When the report was already loaded and refresh is checked, the rebuild is skipped and
        ' control jumps to funcExit, which sets the same flags again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo funcExit
        End If

        ' Set before loading, so the next call with RefreshReport checked takes the skip path.
        ReportReload = True

        LableHading.Text = "NRGP (Delivery) Register"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        clearLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        '   Add The Columns
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' ReportFilters(7) adds one tax-number column whose caption depends on Comp_GSTType; the
        ' row loop writes GstNo under the same test.
        If ReportFilters(7) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("TIN No.", 100, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        Call setListHeight(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        '[   this array handle the no of column of Master Listview
        ReDim MasterData(MastList.Columns.Count)
        ' Repainting stays suspended until the EndUpdate at funcExit.
        MastList.BeginUpdate()
        vv = 0

        '-    getting The data 
        Sql = "select dated,vchcode,vchno,mastercode1,v8,v145,v151,seriescode," & _
                    "(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as pname"
        Sql = Sql & ",(select " & ReportFilters(6) & " from master1 where code in (select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as AccountName "
        Sql = Sql & ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname,(select name from master1 where code =tran2.mastercode2) as mcname"
        Sql = Sql & ",(select t10 from master1 where  code in (select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as GstNo,(select name from master1 as m where m.code=tran2.v4) as unit "
        Sql = Sql & ",(select matissrectype from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype=11) as mtissrecty,(select t18 from master1 where  code in (select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as MobileNo"
        Sql = Sql & " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype=11)"

        ' ONE matches one account code, ALL keeps every vchtype 11 voucher, GROUP uses the
        ' convertVarToSelectionStr text followed by -1, SELECTED inserts
        ' AppGlobals.TempSelectedAccount as given, and CATEGORY takes accounts linked to the
        ' category code in mastercategory. Each branch closes the v1 list and then, in a second
        ' append, the outer vchcode IN. Any other mode adds no account clause.
        If ReportFilters(0) = "ONE" Then
            Sql = Sql & " and vchcode in (select vchcode from tran1 where vchtype=11 and v1 in (" & _
                        AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & ")"
            Sql = Sql & ")"

        ElseIf ReportFilters(0) = "ALL" Then
            Sql = Sql & " and vchcode in (select vchcode from tran1 where vchtype=11 "
            Sql = Sql & ")"
        ElseIf ReportFilters(0) = "GROUP" Then
            Sql = Sql & " and vchcode in (select vchcode from tran1 where vchtype=11 and  v1 in (" & _
                        convertVarToSelectionStr(CStr(ReportFilters(2)), False) & "-1)"
            Sql = Sql & ")"
        ElseIf ReportFilters(0) = "SELECTED" Then
            Sql = Sql & " and vchcode in (select vchcode from tran1 where vchtype=11 and  v1 in (" & _
                AppGlobals.TempSelectedAccount & ")"
            Sql = Sql & ")"

        ElseIf ReportFilters(0) = "CATEGORY" Then
            Sql = Sql & " and vchcode in (select vchcode from tran1 where vchtype=11 and  v1 in (select mastercode from mastercategory where catecode=" & _
                        AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & " )"
            Sql = Sql & ")"

        End If

        If ReportFilters(3) = "--All Series--" Then
            Sql = Sql & ""
        Else
            ' The series name is resolved with 11, the same value used in the vchtype filter.
            Sql = Sql & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(3)), 11) & "  "
        End If

        Sql = Sql & " and dated >= " & FormatSqlDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(5)), 0, False) & "  "

        Sql = Sql & "  order by dated,vchno,vchcode"
        clearLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header follows the same mode values as the query; GROUP shows ReportFilters(1),
        ' while ONE and CATEGORY show ReportFilters(2).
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

        Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
        If AppGlobals.Comp_CompanyDateType = EnglishDate Then
            Lbl_Header5.Text = "From : " & ConvertDateTime(CDate(ReportFilters(4))) & " To : " & ConvertDateTime(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        Dim rsLoadChallanRep As New ADODB.Recordset

        rsLoadChallanRep = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        TempRecordCnt = 1
        While rsLoadChallanRep.EOF = False
            ' The loop stops once reportAbort is True, and funcExit leaves it True, so it must be
            ' False on entry for any row to load.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            ' For example, the 3rd of 4 rows sets the bar to 75.
            PrgressBar.Value = CInt((TempRecordCnt / rsLoadChallanRep.RecordCount) * 100)
            TempRecordCnt = TempRecordCnt + 1

            For gg = 0 To MastList.Columns.Count - 1
                MasterData(gg) = ""
            Next

            If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                MasterData(0) = ConvertDateTime(CDate(rsLoadChallanRep("dated").Value))
            Else
                MasterData(0) = Format(rsLoadChallanRep("dated").Value, "dd-MM-yyyy")
            End If
            MasterData(1) = Trim(CStr(rsLoadChallanRep("vchno").Value))
            MasterData(2) = rsLoadChallanRep("pname").Value

            ' vv starts after Date, Vch No and Party Name and moves past only the columns that
            ' exist, so it stays equal to the ListView column index.
            vv = 3

            If ReportFilters(7) = "Y" Then
                MasterData(vv) = rsLoadChallanRep("GstNo").Value
                vv = vv + 1
            End If
            If ReportFilters(8) = "Y" Then
                MasterData(vv) = rsLoadChallanRep("MobileNo").Value
                vv = vv + 1
            End If

            MasterData(vv) = rsLoadChallanRep("Iname").Value
            vv = vv + 1
            MasterData(vv) = rsLoadChallanRep("mcname").Value
            vv = vv + 1
            ' A negative v145 is shown and totalled as positive, and the price divides v151 by
            ' that positive figure: v145 -5 and v151 250 give Qty 5, Price 50 and Amount 250.
            If rsLoadChallanRep("v145").Value < 0 Then
                MasterData(vv) = FormatAmount(CDbl(rsLoadChallanRep("v145").Value * (-1)), 2)

                ' A blank total slot becomes 0 so that CDbl can read it.
                If Len(Trim(Throw_Total_Footer(vv))) = 0 Then
                    Throw_Total_Footer(vv) = 0
                End If
                Throw_Total_Footer(vv) = FormatAmount(CDbl(Throw_Total_Footer(vv)) + CDbl(rsLoadChallanRep("v145").Value * (-1)), 2)
                vv = vv + 1
                MasterData(vv) = rsLoadChallanRep("unit").Value
                vv = vv + 1


                MasterData(vv) = FormatAmount(CDbl(rsLoadChallanRep("v151").Value / (rsLoadChallanRep("v145").Value * (-1))), 2)
                vv = vv + 1
            Else
                MasterData(vv) = FormatAmount(CDbl(rsLoadChallanRep("v145").Value), 2)

                If Len(Trim(Throw_Total_Footer(vv))) = 0 Then
                    Throw_Total_Footer(vv) = 0
                End If
                Throw_Total_Footer(vv) = FormatAmount(CDbl(Throw_Total_Footer(vv)) + CDbl(rsLoadChallanRep("v145").Value), 2)
                vv = vv + 1
                MasterData(vv) = rsLoadChallanRep("unit").Value
                vv = vv + 1

                MasterData(vv) = FormatAmount(CDbl(rsLoadChallanRep("v151").Value / rsLoadChallanRep("v145").Value), 2)
                vv = vv + 1
            End If
            ' The amount is v151 as stored and is totalled in its own footer slot, whatever the
            ' sign of v145.
            MasterData(vv) = FormatAmount(CDbl(rsLoadChallanRep("v151").Value), 2)
            If Len(Trim(Throw_Total_Footer(vv))) = 0 Then
                Throw_Total_Footer(vv) = 0
            End If
            Throw_Total_Footer(vv) = FormatAmount(CDbl(Throw_Total_Footer(vv)) + CDbl(rsLoadChallanRep("v151").Value), 2)
            vv = vv + 1

            Call addItemToList(MastList, MasterData, rsLoadChallanRep("vchcode").Value, 1, 1, 1, rsLoadChallanRep("seriescode").Value)
            MastLvItm = New ListViewItem(MasterData)
            ' The Tag holds vchcode and seriescode, each followed by a semicolon.
            MastLvItm.Tag = rsLoadChallanRep("Vchcode").Value & ";" & rsLoadChallanRep("seriescode").Value & ";"
            MastList.Items.Add(MastLvItm)

            rsLoadChallanRep.MoveNext()
        End While
        rsLoadChallanRep.Close()

' Reached both by the GoTo and by normal completion, so the flags are set and the progress bar
' hidden either way.
funcExit:
        MastList.EndUpdate()
        AppGlobals.reportAbort = True
        AppGlobals.tmpentercnt = True
        PrgressBar.Visible = False
        Application.DoEvents()


        Exit Sub
    End Sub


End Class
