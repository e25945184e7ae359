' Fills a ListView with an indent register: one row per item group of vouchers whose vchtype is
' 31, within a date range and optionally narrowed by series and record type. The caller supplies
' filter values in ReportFilters by position, and the method turns them into one SQL text, runs it
' through QueryExecutor and writes each result row into a string array whose slots match the
' columns added just before. When ReportFilters item 6 is "Y" the layout also carries inventory
' parameter columns and optional-field columns. Quantity and amount totals are summed into
' Throw_Total_Footer by column index. The shared reportAbort and tmpentercnt flags and the ByRef
' ReportReload flag link this call to the caller's refresh and cancel handling.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Management
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class InvRepModule

#Region "Inventory Reports"

    ''' <summary>
    ''' Every argument is ByRef, so the caller sees any change this method makes, most importantly
    ''' to ReportReload and to the footer totals array. ReportFilters is read by position: item 0 is
    ''' the series name or the "--All Series--" marker, items 1 and 2 are the from and to dates,
    ''' item 3 is the master1 column used for display names, item 4 is "Y" to show price and amount,
    ''' item 5 is the mode (ALL, In-House, Purchase Requisition, Production Order), item 6 is "Y"
    ''' for the parameter layout, and item 7 is "Y" to include unapproved vouchers.
    ''' </summary>
    Public Sub loadIndentRegister(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds the voucher series configuration loaded for the chosen series, and is read only to
        ' learn how many optional fields that series defines and what their captions are.
        Dim CLS As ConfigurationInfo.udtVoucherSeriesConfig
        ' One-based counter of the rows read so far, used only to drive the progress bar
        ' percentage. It starts at 1 before each query runs, so the bar reaches 100 on the last
        ' row.
        Dim RptRecordCnt As Long
        ' The twenty OptionalFld flags decide, all at once, which optional-field columns are
        ' added, which opN subqueries go into the SQL, and which result fields are read into the
        ' row. They start False and are only ever set to True, so a series with OptFld 3 turns on
        ' flags 1 to 3 and leaves the rest False. Any new column step must test the same flag in
        ' all three places, or the cells slide under the wrong headers.
        Dim Optionalfld1 As Boolean
        Dim OptionalFld2 As Boolean
        Dim OptionalFld3 As Boolean
        Dim OptionalFld4 As Boolean
        Dim OptionalFld5 As Boolean
        Dim OptionalFld6 As Boolean
        Dim OptionalFld7 As Boolean
        Dim OptionalFld8 As Boolean
        Dim OptionalFld9 As Boolean
        Dim OptionalFld10 As Boolean
        Dim OptionalFld11 As Boolean
        Dim OptionalFld12 As Boolean
        Dim OptionalFld13 As Boolean
        Dim OptionalFld14 As Boolean
        Dim OptionalFld15 As Boolean
        Dim OptionalFld16 As Boolean
        Dim OptionalFld17 As Boolean
        Dim OptionalFld18 As Boolean
        Dim OptionalFld19 As Boolean
        Dim OptionalFld20 As Boolean
        ' Column captions for the optional fields, filled either with the generic text Op1 to Op20
        ' or with the captions from the series configuration. A caption is only assigned when its
        ' matching flag is True, so an unset caption is never used as a header.
        Dim strOp1 As String
        Dim strOp2 As String
        Dim strOp3 As String
        Dim strOp4 As String
        Dim strOp5 As String
        Dim strOp6 As String
        Dim strOp7 As String
        Dim strOp8 As String
        Dim strOp9 As String
        Dim strOp10 As String
        Dim strOp11 As String
        Dim strOp12 As String
        Dim strOp13 As String
        Dim strOp14 As String
        Dim strOp15 As String
        Dim strOp16 As String
        Dim strOp17 As String
        Dim strOp18 As String
        Dim strOp19 As String
        Dim strOp20 As String

        ' When the refresh box is ticked and a report has already been loaded, this call does not
        ' rebuild anything. It only raises the abort flags and hides the progress bar, and then it
        ' falls through to the same closing steps as ExitFn. Both conditions are checked with a
        ' non-short-circuit And, which is harmless here because each side is only a property or a
        ' Boolean read.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' tmpentercnt and reportAbort are shared state declared outside this method. The row
            ' loops below test reportAbort before every record, and this method itself only ever
            ' sets it to True. So the caller must clear it before asking for a rebuild, or the
            ' loops stop at their first row.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the window process pending paint messages so the progress bar disappears
            ' straight away, instead of waiting until control returns to the message loop.
            Application.DoEvents()
        Else
            ' Marks that a report has now been built. The ByRef update is what makes the next
            ' call, with the refresh box ticked, take the abort path above instead of rebuilding.
            ReportReload = True

            ' The grid is emptied of both rows and columns before anything else, because both
            ' layouts below add their own columns from scratch. The footer totals are then reset
            ' through FooterColumns before any row is summed into them.
            LableHading.Text = "Indent Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ''Footers 
            Call FooterColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '' FILTER for Mastername or Group
            Dim MyWhrCls$ = ""
            If ReportBranchName <> "ALL" Then
                If ReportBranchGroup = "ONE" Then
                    MyWhrCls$ = MyWhrCls$ & " and seriescode in (" & findnameorcode(ReportBranchName, False) & " ) "
                ElseIf ReportBranchGroup = "GROUP" Then
                    MyWhrCls$ = MyWhrCls$ & " and seriescode in (" & findnameorcode(ReportBranchName, True) & " ) "
                End If
            End If
            ''End of Master or Group Filter

            If ReportFilters.Item(6) = "Y" Then

                Dim MyLocalRs1 As ADODB.Recordset
                ' Reads the parameter configuration row whose itemgrpcode is -1, which supplies
                ' the captions p1 to p12 used in the parameter column headers. The
                ' numberofparameter column is selected but never read here. The count that decides
                ' how many parameter columns appear comes from
                ' InventorySettings.udtInvParameterDet.NumberofParameter.
                Dim MyLocalsel As String = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12 from parameterconfig where itemgrpcode=-1"
                MyLocalRs1 = New ADODB.Recordset
                ' The assignment replaces the recordset created on the previous line with the one
                ' returned by QueryExecutor. The argument 1 is passed through as given.
                MyLocalRs1 = QueryExecutor.RunSqlQueryReturn(MyLocalsel, 1)
                ' With no configuration row, this branch adds no columns and no rows, and the
                ' method goes straight to the closing steps. The grid is then left empty with the
                ' headers reset.
                If MyLocalRs1.RecordCount > 0 Then
                    ' Column building, SQL assembly and row filling all happen inside this loop
                    ' over the configuration rows. Header captions are taken from the current
                    ' configuration row, and the cursor is only advanced after every voucher row
                    ' has been written.
                    Do While Not MyLocalRs1.EOF

                        ' The first six columns are fixed, and the row code relies on their
                        ' positions: 0 is date, 1 is voucher number, 2 is type, 3 and 4 are the
                        ' two MC names, and 5 is item name. Parameter columns always start at
                        ' index 6, so reordering these columns means changing every dsp index
                        ' below.
                        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Type", 120, HorizontalAlignment.Center)
                        MastList.Columns.Add("Target MC", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Source MC", 100, HorizontalAlignment.Left)

                        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)


                        ''Parameter columns 
                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                            ' Exactly NumberofParameter parameter columns are added, each headed
                            ' P<n>(caption). For example, with NumberofParameter 3 and captions
                            ' Size, Colour and Grade, the headers are P1(Size), P2(Colour) and
                            ' P3(Grade) at indexes 6 to 8. Any value outside 1 to 12 adds none,
                            ' and the row code follows the same ladder, so headers and cells stay
                            ' in step.
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 6 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 7 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 8 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P8(" & MyLocalRs1.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 9 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P8(" & MyLocalRs1.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P9(" & MyLocalRs1.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 10 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P8(" & MyLocalRs1.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P9(" & MyLocalRs1.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P10(" & MyLocalRs1.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 11 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P8(" & MyLocalRs1.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P9(" & MyLocalRs1.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P10(" & MyLocalRs1.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P11(" & MyLocalRs1.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 12 Then
                            MastList.Columns.Add("P1(" & MyLocalRs1.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & MyLocalRs1.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & MyLocalRs1.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & MyLocalRs1.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & MyLocalRs1.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P6(" & MyLocalRs1.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P7(" & MyLocalRs1.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P8(" & MyLocalRs1.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P9(" & MyLocalRs1.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P10(" & MyLocalRs1.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P11(" & MyLocalRs1.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P12(" & MyLocalRs1.Fields("p12").Value & ")", 100, HorizontalAlignment.Left)
                        End If

                        ' Qty and Unit always follow the parameter columns. With three parameters
                        ' they land at indexes 9 and 10, which are the same indexes where the row
                        ' code writes the quantity and unit cells and where the quantity footer
                        ' total is kept.
                        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Right)

                        ' Price and Amount are added only when filter 4 is "Y". The row code
                        ' checks the same filter before writing those two cells, so with the flag
                        ' off the optional fields move up by two columns.
                        If ReportFilters.Item(4) = "Y" Then
                            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                        End If

                        ''Optional Columns 
                        If ReportFilters.Item(6) = "Y" Then
                            ' For all series there is no single series configuration to read, so
                            ' all twenty optional fields are shown, with the generic captions Op1
                            ' to Op20.
                            If ReportFilters.Item(0) = "--All Series--" Then
                                Optionalfld1 = True
                                OptionalFld2 = True
                                OptionalFld3 = True
                                OptionalFld4 = True
                                OptionalFld5 = True
                                OptionalFld6 = True
                                OptionalFld7 = True
                                OptionalFld8 = True
                                OptionalFld9 = True
                                OptionalFld10 = True
                                OptionalFld11 = True
                                OptionalFld12 = True
                                OptionalFld13 = True
                                OptionalFld14 = True
                                OptionalFld15 = True
                                OptionalFld16 = True
                                OptionalFld17 = True
                                OptionalFld18 = True
                                OptionalFld19 = True
                                OptionalFld20 = True
                                strOp1 = "Op1"
                                strOp2 = "Op2"
                                strOp3 = "Op3"
                                strOp4 = "Op4"
                                strOp5 = "Op5"
                                strOp6 = "Op6"
                                strOp7 = "Op7"
                                strOp8 = "Op8"
                                strOp9 = "Op9"
                                strOp10 = "Op10"
                                strOp11 = "Op11"
                                strOp12 = "Op12"
                                strOp13 = "Op13"
                                strOp14 = "Op14"
                                strOp15 = "Op15"
                                strOp16 = "Op16"
                                strOp17 = "Op17"
                                strOp18 = "Op18"
                                strOp19 = "Op19"
                                strOp20 = "Op20"
                            Else

                                ' Loads the configuration of the chosen series so that its
                                ' optional-field count and captions can be read. The series name
                                ' is turned into a code by MasterSeriesName2Code with the argument
                                ' 9, while the SQL series filter below uses 31. The two arguments
                                ' are kept exactly as written.
                                CLS = VoucherSeriesConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 9), "OptionalWindow", 0)
                                ' OptFld gives how many optional fields the series uses, and the
                                ' ladder turns on that many flags counting from the first. For
                                ' example, OptFld 4 sets flags 1 to 4. A value of 0, or anything
                                ' above 20, leaves every flag False, so no optional columns or
                                ' subqueries are added.
                                If CLS.OptFld = 1 Then
                                    Optionalfld1 = True
                                ElseIf CLS.OptFld = 2 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                ElseIf CLS.OptFld = 3 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                ElseIf CLS.OptFld = 4 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                ElseIf CLS.OptFld = 5 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                ElseIf CLS.OptFld = 6 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                ElseIf CLS.OptFld = 7 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                ElseIf CLS.OptFld = 8 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                ElseIf CLS.OptFld = 9 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                ElseIf CLS.OptFld = 10 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                ElseIf CLS.OptFld = 11 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                ElseIf CLS.OptFld = 12 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                ElseIf CLS.OptFld = 13 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                ElseIf CLS.OptFld = 14 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                ElseIf CLS.OptFld = 15 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                ElseIf CLS.OptFld = 16 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                    OptionalFld16 = True
                                ElseIf CLS.OptFld = 17 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                    OptionalFld16 = True
                                    OptionalFld17 = True
                                ElseIf CLS.OptFld = 18 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                    OptionalFld16 = True
                                    OptionalFld17 = True
                                    OptionalFld18 = True
                                ElseIf CLS.OptFld = 19 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                    OptionalFld16 = True
                                    OptionalFld17 = True
                                    OptionalFld18 = True
                                    OptionalFld19 = True
                                ElseIf CLS.OptFld = 20 Then
                                    Optionalfld1 = True
                                    OptionalFld2 = True
                                    OptionalFld3 = True
                                    OptionalFld4 = True
                                    OptionalFld5 = True
                                    OptionalFld6 = True
                                    OptionalFld7 = True
                                    OptionalFld8 = True
                                    OptionalFld9 = True
                                    OptionalFld10 = True
                                    OptionalFld11 = True
                                    OptionalFld12 = True
                                    OptionalFld13 = True
                                    OptionalFld14 = True
                                    OptionalFld15 = True
                                    OptionalFld16 = True
                                    OptionalFld17 = True
                                    OptionalFld18 = True
                                    OptionalFld19 = True
                                    OptionalFld20 = True

                                End If
                                ' Caption n comes from udtMasterOptionalFld(n-1), because the
                                ' configuration array is zero-based while the flags are numbered
                                ' from 1. For example, flag 3 takes its caption from element 2.
                                ' Only flags that are set are read, so the array only needs to
                                ' hold OptFld entries.
                                If Optionalfld1 = True Then
                                    strOp1 = CLS.udtMasterOptionalFld(0).Caption
                                End If
                                If OptionalFld2 = True Then
                                    strOp2 = CLS.udtMasterOptionalFld(1).Caption
                                End If
                                If OptionalFld3 = True Then
                                    strOp3 = CLS.udtMasterOptionalFld(2).Caption
                                End If
                                If OptionalFld4 = True Then
                                    strOp4 = CLS.udtMasterOptionalFld(3).Caption
                                End If
                                If OptionalFld5 = True Then
                                    strOp5 = CLS.udtMasterOptionalFld(4).Caption
                                End If
                                If OptionalFld6 = True Then
                                    strOp6 = CLS.udtMasterOptionalFld(5).Caption
                                End If
                                If OptionalFld7 = True Then
                                    strOp7 = CLS.udtMasterOptionalFld(6).Caption
                                End If
                                If OptionalFld8 = True Then
                                    strOp8 = CLS.udtMasterOptionalFld(7).Caption
                                End If
                                If OptionalFld9 = True Then
                                    strOp9 = CLS.udtMasterOptionalFld(8).Caption
                                End If
                                If OptionalFld10 = True Then
                                    strOp10 = CLS.udtMasterOptionalFld(9).Caption
                                End If
                                If OptionalFld11 = True Then
                                    strOp11 = CLS.udtMasterOptionalFld(10).Caption
                                End If
                                If OptionalFld12 = True Then
                                    strOp12 = CLS.udtMasterOptionalFld(11).Caption
                                End If
                                If OptionalFld13 = True Then
                                    strOp13 = CLS.udtMasterOptionalFld(12).Caption
                                End If
                                If OptionalFld14 = True Then
                                    strOp14 = CLS.udtMasterOptionalFld(13).Caption
                                End If
                                If OptionalFld15 = True Then
                                    strOp15 = CLS.udtMasterOptionalFld(14).Caption
                                End If
                                If OptionalFld16 = True Then
                                    strOp16 = CLS.udtMasterOptionalFld(15).Caption
                                End If
                                If OptionalFld17 = True Then
                                    strOp17 = CLS.udtMasterOptionalFld(16).Caption
                                End If
                                If OptionalFld18 = True Then
                                    strOp18 = CLS.udtMasterOptionalFld(17).Caption
                                End If
                                If OptionalFld19 = True Then
                                    strOp19 = CLS.udtMasterOptionalFld(18).Caption
                                End If
                                If OptionalFld20 = True Then
                                    strOp20 = CLS.udtMasterOptionalFld(19).Caption
                                End If


                            End If

                            ' The optional columns are appended in flag order, after Qty, Unit and
                            ' any Price and Amount columns. The row code writes the opf values in
                            ' the same order and steps its column index once per set flag, so
                            ' column n of this block always lines up with subquery opfn.
                            If Optionalfld1 = True Then
                                MastList.Columns.Add(strOp1, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld2 = True Then
                                MastList.Columns.Add(strOp2, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld3 = True Then
                                MastList.Columns.Add(strOp3, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld4 = True Then
                                MastList.Columns.Add(strOp4, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld5 = True Then
                                MastList.Columns.Add(strOp5, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld6 = True Then
                                MastList.Columns.Add(strOp6, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld7 = True Then
                                MastList.Columns.Add(strOp7, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld8 = True Then
                                MastList.Columns.Add(strOp8, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld9 = True Then
                                MastList.Columns.Add(strOp9, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld10 = True Then
                                MastList.Columns.Add(strOp10, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld11 = True Then
                                MastList.Columns.Add(strOp11, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld12 = True Then
                                MastList.Columns.Add(strOp12, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld13 = True Then
                                MastList.Columns.Add(strOp13, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld14 = True Then
                                MastList.Columns.Add(strOp14, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld15 = True Then
                                MastList.Columns.Add(strOp15, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld16 = True Then
                                MastList.Columns.Add(strOp16, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld17 = True Then
                                MastList.Columns.Add(strOp17, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld18 = True Then
                                MastList.Columns.Add(strOp18, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld19 = True Then
                                MastList.Columns.Add(strOp19, 100, HorizontalAlignment.Left)
                            End If
                            If OptionalFld20 = True Then
                                MastList.Columns.Add(strOp20, 100, HorizontalAlignment.Left)
                            End If
                        End If
                        ' Details view with grid lines and full-row selection is set only after
                        ' every column exists. The layout is then complete before rows are added.
                        MastList.View = View.Details
                        MastList.GridLines = True
                        MastList.FullRowSelect = True

                        ' Called after the column set is final and before any row is added, so the
                        ' stored column selection for IndentRegister reflects exactly the headers
                        ' built above.
                        Call CreateUserColSelFile("IndentRegister", MastList)

                        ' dsp is the row buffer reused for every record. It is sized from the
                        ' final column count, and its slot indexes match the column indexes above.
                        ' ReDim takes the upper bound, so the array holds one slot more than there
                        ' are columns.
                        Dim dsp$()
                        ReDim dsp(MastList.Columns.Count)
                        Dim LItem As ListViewItem
                        ' l is the running column index while a row is filled. Each cell write is
                        ' followed by l = l + 1, so the number of parameter and optional cells
                        ' decides where each later cell lands.
                        Dim l As Integer = 0
                        ' Holds the item's average rate for the current row. It is recomputed on
                        ' every row from the opqty and amt subquery fields.
                        Dim totamount As Double
                        ' Remembers the voucher code of the previous row, so that only the first
                        ' row of each voucher shows the date, number, type and party cells.
                        Dim Vchcode As Long
                        Dim sQry As String
                        Dim rs As ADODB.Recordset

                        Dim strAllqryCond As String

                        ' The condition is used inside the opqty and amt subqueries. It ties the
                        ' rate lookup to the same item and the same twelve parameter values as the
                        ' outer row, so each parameter combination gets its own average rate. For
                        ' the ALL mode no record-type filter is added, only the parameter
                        ' matching.
                        If ReportFilters.Item(5) = "ALL" Then
                            strAllqryCond = "  and v.para1=vchitemref.para1 and v.para2=vchitemref.para2 and v.para3=vchitemref.para3 and v.para4=vchitemref.para4 and v.para5=vchitemref.para5 and v.para6=vchitemref.para6 and v.para7=vchitemref.para7 and v.para8=vchitemref.para8 and v.para9=vchitemref.para9 and v.para10=vchitemref.para10 and v.para11=vchitemref.para11 and v.para12=vchitemref.para12  "
                        ElseIf ReportFilters.Item(5) = "In-House" Then
                            ' The In-House, Purchase Requisition and Production Order modes add
                            ' the same parameter matching plus a fixed rectype of 37, 38 or 39.
                            ' These are the values the row code later maps back to the labels
                            ' In-House, Purc. Req. and Prd. Ord.
                            strAllqryCond = " and v.rectype = " & 37 & "  and v.para1=vchitemref.para1 and v.para2=vchitemref.para2 and v.para3=vchitemref.para3 and v.para4=vchitemref.para4 and v.para5=vchitemref.para5 " & _
                                    " and v.para6=vchitemref.para6 and v.para7=vchitemref.para7 and v.para8=vchitemref.para8 and v.para9=vchitemref.para9 and v.para10=vchitemref.para10 and v.para11=vchitemref.para11 " & _
                                    "and v.para12=vchitemref.para12 "
                        ElseIf ReportFilters.Item(5) = "Purchase Requisition" Then
                            strAllqryCond = " and v.rectype = " & 38 & "  and v.para1=vchitemref.para1 and v.para2=vchitemref.para2 and v.para3=vchitemref.para3 and v.para4=vchitemref.para4 and v.para5=vchitemref.para5 " & _
                                  "and v.para6=vchitemref.para6 and v.para7=vchitemref.para7 and v.para8=vchitemref.para8 and v.para9=vchitemref.para9 and v.para10=vchitemref.para10 and v.para11=vchitemref.para11 " & _
                                  "and v.para12=vchitemref.para12 "
                        ElseIf ReportFilters.Item(5) = "Production Order" Then
                            strAllqryCond = " and v.rectype = " & 39 & "  and v.para1=vchitemref.para1 and v.para2=vchitemref.para2 and v.para3=vchitemref.para3 and v.para4=vchitemref.para4 and v.para5=vchitemref.para5 " & _
                                    "and v.para6=vchitemref.para6 and v.para7=vchitemref.para7 and v.para8=vchitemref.para8 and v.para9=vchitemref.para9 and v.para10=vchitemref.para10 and v.para11=vchitemref.para11 " & _
                                    "and v.para12=vchitemref.para12 "
                        End If


                        ' The outer query sums mainqty per group as qty. For each row, one
                        ' subquery sums mainqty and another sums amount over method 1 lines of the
                        ' same item in the date range, returned as opqty and amt. Other subqueries
                        ' fetch the voucher's series code and, using the master1 column named by
                        ' filter 3, the mccode name. The filter text is placed into the SQL
                        ' exactly as given.
                        sQry = "select dated,PostApprovalStatus,vchcode,vchno,itemcode,rectype,sum(mainqty) as qty,para1,para2,para3,para4,para5, para6,para7,para8,para9,para10,para11,para12" & _
                                ",(select sum(mainqty) from vchitemref as v where v.itemcode=vchitemref.itemcode and v.method=1 and v.vchtype in(31) " & strAllqryCond & " and v.dated>=" & FromDateSel(ReportFilters.Item(1), 0, False) & _
                                " and v.dated<=" & FromDateSel(ReportFilters.Item(2), 0, False) & ") as opqty" & _
                                ",(select sum(amount) from vchitemref as v where v.itemcode=vchitemref.itemcode and v.method=1 and v.vchtype in(31)" & strAllqryCond & " and v.dated>=" & FromDateSel(ReportFilters.Item(1), 0, False) & _
                                " and v.dated<=" & FromDateSel(ReportFilters.Item(2), 0, False) & ") as amt" & _
                                ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & _
                                ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.mccode) as mcname"
                        ' IName and pname come from the same master1 display column as mcname, for
                        ' the item code and the party code. The unit name is found in two steps:
                        ' the item's v1 value is looked up, then the master1 row with that code
                        ' and mastertype 8 supplies the name.
                        sQry = sQry + ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.itemcode) as IName" & _
                                             ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode) and m.mastertype=8) as unit  "

                        ' Each set optional flag adds one subquery reading opN from vchotherinfo
                        ' for the row's voucher, aliased opfN. The row code reads the fields by
                        ' these aliases, so the alias numbers must match the flag numbers.
                        If Optionalfld1 = True Then
                            sQry = sQry + ",(select op1 from vchotherinfo where vchcode=vchitemref.vchcode) as opf1"
                        End If
                        If OptionalFld2 = True Then
                            sQry = sQry + ",(select op2 from vchotherinfo where vchcode=vchitemref.vchcode) as opf2"
                        End If
                        If OptionalFld3 = True Then
                            sQry = sQry + ",(select op3 from vchotherinfo where vchcode=vchitemref.vchcode) as opf3"
                        End If
                        If OptionalFld4 = True Then
                            sQry = sQry + ",(select op4 from vchotherinfo where vchcode=vchitemref.vchcode) as opf4"
                        End If
                        If OptionalFld5 = True Then
                            sQry = sQry + ",(select op5 from vchotherinfo where vchcode=vchitemref.vchcode) as opf5"
                        End If
                        If OptionalFld6 = True Then
                            sQry = sQry + ",(select op6 from vchotherinfo where vchcode=vchitemref.vchcode) as opf6"
                        End If
                        If OptionalFld7 = True Then
                            sQry = sQry + ",(select op7 from vchotherinfo where vchcode=vchitemref.vchcode) as opf7"
                        End If
                        If OptionalFld8 = True Then
                            sQry = sQry + ",(select op8 from vchotherinfo where vchcode=vchitemref.vchcode) as opf8"
                        End If
                        If OptionalFld9 = True Then
                            sQry = sQry + ",(select op9 from vchotherinfo where vchcode=vchitemref.vchcode) as opf9"
                        End If
                        If OptionalFld10 = True Then
                            sQry = sQry + ",(select op10 from vchotherinfo where vchcode=vchitemref.vchcode) as opf10"
                        End If
                        If OptionalFld11 = True Then
                            sQry = sQry + ",(select op11 from vchotherinfo where vchcode=vchitemref.vchcode) as opf11"
                        End If
                        If OptionalFld12 = True Then
                            sQry = sQry + ",(select op12 from vchotherinfo where vchcode=vchitemref.vchcode) as opf12"
                        End If
                        If OptionalFld13 = True Then
                            sQry = sQry + ",(select op13 from vchotherinfo where vchcode=vchitemref.vchcode) as opf13"
                        End If
                        If OptionalFld14 = True Then
                            sQry = sQry + ",(select op14 from vchotherinfo where vchcode=vchitemref.vchcode) as opf14"
                        End If
                        If OptionalFld15 = True Then
                            sQry = sQry + ",(select op15 from vchotherinfo where vchcode=vchitemref.vchcode) as opf15"
                        End If
                        If OptionalFld16 = True Then
                            sQry = sQry + ",(select op16 from vchotherinfo where vchcode=vchitemref.vchcode) as opf16"
                        End If
                        If OptionalFld17 = True Then
                            sQry = sQry + ",(select op17 from vchotherinfo where vchcode=vchitemref.vchcode) as opf17"
                        End If
                        If OptionalFld18 = True Then
                            sQry = sQry + ",(select op18 from vchotherinfo where vchcode=vchitemref.vchcode) as opf18"
                        End If
                        If OptionalFld19 = True Then
                            sQry = sQry + ",(select op19 from vchotherinfo where vchcode=vchitemref.vchcode) as opf19"
                        End If
                        If OptionalFld20 = True Then
                            sQry = sQry + ",(select op20 from vchotherinfo where vchcode=vchitemref.vchcode) as opf20"
                        End If
                        ' Only vchitemref lines with vchtype 31 are listed. The same vchtype is
                        ' used inside the opqty and amt subqueries, so the rate comes from the
                        ' same kind of voucher lines as the rows.
                        sQry = sQry + "  from vchitemref where vchtype in(31) "
                        ' Unless filter 7 is "Y", lines with PostApprovalStatus 0 are left out in
                        ' SQL. When they are included, the row code below shows them in maroon
                        ' instead.
                        If ReportFilters.Item(7) <> "Y" Then
                            sQry = sQry & " and PostApprovalStatus <> 0 "
                        End If
                        ' The date bounds are inclusive at both ends. FromDateSel turns each
                        ' filter date into the SQL date text, using the same arguments everywhere
                        ' it is called.
                        sQry = sQry & "  and dated >= " & FromDateSel(ReportFilters.Item(1), 0, False) & "  and dated <= " & FromDateSel(ReportFilters.Item(2), 0, False) & "  "
                        ''FILTER BY RECORDTYPE
                        If ReportFilters.Item(5) = "ALL" Then

                        ElseIf ReportFilters.Item(5) = "In-House" Then
                            ' The record-type filter on the outer rows matches the one inside the
                            ' rate subqueries, so for a given mode both the listed lines and their
                            ' rate come from the same rectype.
                            sQry = sQry & " and rectype=" & 37 & ""
                        ElseIf ReportFilters.Item(5) = "Purchase Requisition" Then
                            sQry = sQry & " and rectype=" & 38 & " "
                        ElseIf ReportFilters.Item(5) = "Production Order" Then
                            sQry = sQry & " and rectype=" & 39 & ""
                        End If

                        If ReportFilters.Item(0) = "--All Series--" Then
                            sQry = sQry & ""
                        Else
                            ' For a single series, only vouchers whose tran1 seriescode equals the
                            ' code of the chosen series are kept. The "--All Series--" marker adds
                            ' no condition.
                            sQry = sQry & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 31) & ")  "
                        End If

                        sQry = sQry & "  and dated >= " & FromDateSel(ReportFilters.Item(1), 0, False) & "  and dated <= " & FromDateSel(ReportFilters.Item(2), 0, False) & "  "

                        ' Grouping by item, reference, voucher, party, mccode, rectype, all twelve
                        ' parameters and approval status means that lines of one voucher that
                        ' differ in any of these become separate rows. Ordering by date, then
                        ' voucher number, then item keeps the rows of each voucher next to each
                        ' other. The first-row check on Vchcode depends on that.
                        sQry = sQry + " group by itemcode,refcode,refno,vchcode,vchno,vchtype,dated,mccode,partycode,rectype,para1,para2,para3,para4,para5, para6,para7,para8,para9,para10,para11,para12 ,PostApprovalStatus order by dated,vchno,itemcode,refcode,PostApprovalStatus"

                        ' The footers are reset again here, now that the column layout is final.
                        ' The heading labels are filled after that call so the reset does not
                        ' overwrite them.
                        Call FooterColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                        ' The report headings repeat the mode and series filters exactly as the
                        ' caller passed them, for example "Mode : ALL" and "Series Name : --All
                        ' Series--".
                        Lbl_Header2.Text = "Mode : " & ReportFilters.Item(5)
                        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

                        ' When the company date type is CalenderMiti, both range ends are
                        ' converted with AD2BS. Otherwise they are shown as dd-MM-yyyy, so 5 March
                        ' 2023 prints as 05-03-2023. The same choice is made for each row's date
                        ' cell.
                        If Comp_CompanyDateType = CalenderMiti Then
                            Lbl_Header5.Text = "From : " & AD2BS(CDate(ReportFilters.Item(1))) & " To : " & AD2BS(CDate(ReportFilters.Item(2)))
                        Else
                            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
                        End If
                        ' -1 is used as the starting value so that the first record always counts
                        ' as the start of a new voucher, as long as -1 never appears as a real
                        ' voucher code.
                        Vchcode = -1
                        rs = New ADODB.Recordset
                        ' The assignment replaces the new recordset from the previous line with
                        ' the query result. The loop that follows relies on RecordCount being
                        ' known when the loop starts.
                        rs = QueryExecutor.RunSqlQueryReturn(sQry, 1)
                        ' Restarting at 1 makes the first row report 1/RecordCount of the way done
                        ' and the last row exactly 100.
                        RptRecordCnt = 1

                        ' With an empty result, no rows are added and no footer totals change
                        ' beyond the FooterColumns reset.
                        If rs.RecordCount > 0 Then
                            Do While Not rs.EOF

                                ' Checked before each row. A raised flag jumps straight to ExitFn,
                                ' leaving the rows added so far in the grid and the footers summed
                                ' only up to this point.
                                If reportAbort Then GoTo ExitFn
                                ' For example, on row 3 of 12 the value is 3 / 12 * 100 = 25.
                                ' Option Strict Off turns the Double into the Integer the property
                                ' expects, so row 1 of 12 gives 8.33, which is rounded to 8.
                                PrgressBar.Value = RptRecordCnt / rs.RecordCount * 100
                                RptRecordCnt = RptRecordCnt + 1

                                ' Every cell is blanked first, so a cell that a branch skips, such
                                ' as a null optional field, shows empty text instead of the
                                ' previous row's value.
                                For n% = 0 To MastList.Columns.Count - 1
                                    dsp(n%) = ""
                                Next

                                ' The first row of a voucher fills the date, voucher number, type
                                ' and both MC name cells. Later rows of the same voucher go to the
                                ' Else branch and leave those five cells blank, which groups the
                                ' voucher's items visually under one heading row.
                                If Vchcode <> rs.Fields("vchcode").Value Then

                                    If Comp_CompanyDateType = CalenderMiti Then
                                        ' The row date follows the same calendar rule as the
                                        ' heading: AD2BS for CalenderMiti, otherwise dd-MM-yyyy.
                                        dsp(0) = AD2BS(CDate(rs.Fields("dated").Value))
                                    Else
                                        dsp(0) = Format((rs.Fields("dated").Value), "dd-MM-yyyy")
                                    End If
                                    ' Converted to a string and trimmed, so any padding stored
                                    ' with the voucher number does not show in the cell.
                                    dsp(1) = Trim(CStr(rs.Fields("vchno").Value))
                                    ' Maps the record type back to a short label: 37 to In-House,
                                    ' 38 to Purc. Req. and 39 to Prd. Ord. Any other value leaves
                                    ' the Type cell empty, which can happen in ALL mode.
                                    If rs.Fields("rectype").Value = 37 Then
                                        dsp(2) = "In-House"
                                    ElseIf rs.Fields("rectype").Value = 38 Then
                                        dsp(2) = "Purc. Req."
                                    ElseIf rs.Fields("rectype").Value = 39 Then
                                        dsp(2) = "Prd. Ord"
                                    Else
                                        dsp(2) = ""
                                    End If
                                    ' Slot 3, under the Target MC header, takes the party-code
                                    ' name pname. Slot 4, under Source MC, takes the mccode name.
                                    dsp(3) = rs.Fields("pname").Value
                                    ' For record types 38 and 39 the Source MC cell is left empty,
                                    ' and the mccode name is shown only for the other types.
                                    If rs.Fields("rectype").Value = 38 Or rs.Fields("rectype").Value = 39 Then
                                        dsp(4) = ""
                                    Else
                                        dsp(4) = rs.Fields("mcname").Value
                                    End If

                                    ''''''''''''''''''''PARAMETERS
                                    l = 5
                                    ' The item name always sits at index 5. The parameter cells
                                    ' that follow start at index 6, which is why l is set to 5
                                    ' just before this write and not carried over from the
                                    ' previous row.
                                    dsp(l) = rs.Fields("iname").Value
                                    l = l + 1

                                    ' This ladder mirrors the header ladder. With
                                    ' NumberofParameter n it converts para1 to paran into names
                                    ' through MasterParameterCode2Name and advances l once per
                                    ' cell. For example, n = 2 writes indexes 6 and 7 and leaves l
                                    ' at 8 for the quantity.
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 6 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 7 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 8 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 9 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 10 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 11 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para11").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 12 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para11").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para12").Value)
                                        l = l + 1
                                    End If

                                    ' The price is the item's average rate for the period: summed
                                    ' amount divided by summed quantity over matching method 1
                                    ' lines. For example, amt 1250 and opqty 50 give 25.
                                    totamount = rs.Fields("amt").Value / rs.Fields("opqty").Value

                                    ' A negative ratio is made positive, so a negative amt or
                                    ' opqty, such as -1250 / 50 = -25, still shows a price of 25.
                                    If totamount < 0 Then totamount = totamount * -1
                                    ' The quantity cell uses GetLineTotalformonlist with the
                                    ' inventory quantity decimals.
                                    dsp(l) = GetLineTotalformonlist(rs.Fields("qty").Value, InventorySettings.QtyDecimal)
                                    ' A footer slot that is still blank is seeded with 0, so that
                                    ' CDbl on the next line has a number to convert instead of an
                                    ' empty string.
                                    If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                    ' The quantity total is kept under the same column index as
                                    ' the quantity cell and rounded to two places after each
                                    ' addition. For example, 12.5 plus 3.25 gives 15.75.
                                    Throw_Total_Footer(l) = Roundnew(CDbl(Throw_Total_Footer(l)) + CDbl(rs.Fields("qty").Value), 2)

                                    l = l + 1

                                    ' The unit cell holds the name returned directly by the unit
                                    ' subquery, and it sits right after Qty.
                                    dsp(l) = rs.Fields("unit").Value
                                    l = l + 1

                                    If ReportFilters.Item(4) = "Y" Then

                                        ' Price is rounded to the inventory price decimals, while
                                        ' the amount and its footer are always rounded to two
                                        ' places.
                                        dsp(l) = Roundnew(totamount, InventorySettings.ItemPriceDecimal)
                                        l = l + 1
                                        ' Amount is rate times quantity. For example, a rate of 25
                                        ' and a qty of 4 gives 100, and the same product is added
                                        ' to the amount footer slot. That slot is seeded with 0
                                        ' when it is blank, just like the quantity total.
                                        dsp(l) = Roundnew(totamount * rs.Fields("qty").Value, 2)
                                        If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                        Throw_Total_Footer(l) = Roundnew(CDbl(Throw_Total_Footer(l)) + CDbl(totamount * rs.Fields("qty").Value), 2)

                                        l = l + 1

                                    End If

                                    ''''''''''''''''''''OPTIONAL FIELD SECTION
                                    If Optionalfld1 = True Then
                                        ' A null optional value leaves the already blanked cell
                                        ' empty. l still advances, so the next optional value
                                        ' stays under its own header. Non-null codes are turned
                                        ' into names with MasterOptFldCode2Name.
                                        If IsDBNull(rs.Fields("opf1").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf1").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld2 = True Then
                                        If IsDBNull(rs.Fields("opf2").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf2").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld3 = True Then
                                        If IsDBNull(rs.Fields("opf3").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf3").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld4 = True Then
                                        If IsDBNull(rs.Fields("opf4").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf4").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld5 = True Then
                                        If IsDBNull(rs.Fields("opf5").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf5").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld6 = True Then
                                        If IsDBNull(rs.Fields("opf6").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf6").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld7 = True Then
                                        If IsDBNull(rs.Fields("opf7").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf7").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld8 = True Then
                                        If IsDBNull(rs.Fields("opf8").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf8").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld9 = True Then
                                        If IsDBNull(rs.Fields("opf9").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf9").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld10 = True Then
                                        If IsDBNull(rs.Fields("opf10").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf10").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld11 = True Then
                                        If IsDBNull(rs.Fields("opf11").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf11").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld12 = True Then
                                        If IsDBNull(rs.Fields("opf12").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf12").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld13 = True Then
                                        If IsDBNull(rs.Fields("opf13").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf13").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld14 = True Then
                                        If IsDBNull(rs.Fields("opf14").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf14").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld15 = True Then
                                        If IsDBNull(rs.Fields("opf15").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf15").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld16 = True Then
                                        If IsDBNull(rs.Fields("opf16").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf16").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld17 = True Then
                                        If IsDBNull(rs.Fields("opf17").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf17").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld18 = True Then
                                        If IsDBNull(rs.Fields("opf18").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf18").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld19 = True Then
                                        If IsDBNull(rs.Fields("opf19").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf19").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld20 = True Then
                                        If IsDBNull(rs.Fields("opf20").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf20").Value)
                                        End If
                                        l = l + 1
                                    End If

                                Else
                                    ' A continuation row of the same voucher clears the five
                                    ' heading cells and restarts at index 5. It then writes the
                                    ' item, parameters, quantity, unit, price and optional cells
                                    ' in exactly the same order as a first row.
                                    dsp(0) = ""
                                    dsp(1) = ""
                                    dsp(2) = ""
                                    dsp(3) = ""
                                    dsp(4) = ""
                                    l = 5
                                    ' Continuation rows still carry their own item name, because
                                    ' each grouped line may be a different item or parameter
                                    ' combination within the voucher.
                                    dsp(l) = rs.Fields("iname").Value
                                    l = l + 1

                                    ' Same parameter ladder as for a first row, so a continuation
                                    ' row's cells stay aligned with the P1 to Pn headers.
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 6 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 7 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 8 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 9 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 10 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 11 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para11").Value)
                                        l = l + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 12 Then
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para1").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para2").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para3").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para4").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para5").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para6").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para7").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para8").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para9").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para10").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para11").Value)
                                        l = l + 1
                                        dsp(l) = MasterData.MasterParameterCode2Name(rs.Fields("para12").Value)
                                        l = l + 1
                                    End If

                                    ' The average rate is worked out the same way as for a first
                                    ' row, so every line of an item in the period shows the same
                                    ' price, whichever voucher it belongs to.
                                    totamount = rs.Fields("amt").Value / rs.Fields("opqty").Value
                                    If totamount < 0 Then totamount = totamount * -1
                                    ' A continuation row formats the quantity with Roundnew and
                                    ' the quantity decimals, while a first row uses
                                    ' GetLineTotalformonlist. Its total is added to the same
                                    ' footer slot either way.
                                    dsp(l) = Roundnew(rs.Fields("qty").Value, InventorySettings.QtyDecimal)
                                    If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                    Throw_Total_Footer(l) = Roundnew(CDbl(Throw_Total_Footer(l)) + CDbl(rs.Fields("qty").Value), 2)
                                    l = l + 1
                                    dsp(l) = rs.Fields("unit").Value
                                    l = l + 1
                                    ' Price and Amount are written only when the columns exist,
                                    ' keeping l in step with the headers added under filter 4.
                                    If ReportFilters.Item(4) = "Y" Then
                                        dsp(l) = Roundnew(totamount, InventorySettings.ItemPriceDecimal)
                                        l = l + 1
                                        dsp(l) = Roundnew((totamount * rs.Fields("qty").Value), 2)
                                        If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                        Throw_Total_Footer(l) = Roundnew(CDbl(Throw_Total_Footer(l)) + CDbl(totamount * rs.Fields("qty").Value), 2)
                                        l = l + 1
                                    End If

                                    ''''''''''''''''''''OPTIONAL FIELD SECTION
                                    If Optionalfld1 = True Then
                                        ' Optional values come from the voucher's vchotherinfo
                                        ' row, so a continuation row shows the same optional
                                        ' values as the voucher's first row.
                                        If IsDBNull(rs.Fields("opf1").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf1").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld2 = True Then
                                        If IsDBNull(rs.Fields("opf2").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf2").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld3 = True Then
                                        If IsDBNull(rs.Fields("opf3").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf3").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld4 = True Then
                                        If IsDBNull(rs.Fields("opf4").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf4").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld5 = True Then
                                        If IsDBNull(rs.Fields("opf5").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf5").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld6 = True Then
                                        If IsDBNull(rs.Fields("opf6").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf6").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld7 = True Then
                                        If IsDBNull(rs.Fields("opf7").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf7").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld8 = True Then
                                        If IsDBNull(rs.Fields("opf8").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf8").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld9 = True Then
                                        If IsDBNull(rs.Fields("opf9").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf9").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld10 = True Then
                                        If IsDBNull(rs.Fields("opf10").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf10").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld11 = True Then
                                        If IsDBNull(rs.Fields("opf11").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf11").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld12 = True Then
                                        If IsDBNull(rs.Fields("opf12").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf12").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld13 = True Then
                                        If IsDBNull(rs.Fields("opf13").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf13").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld14 = True Then
                                        If IsDBNull(rs.Fields("opf14").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf14").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld15 = True Then
                                        If IsDBNull(rs.Fields("opf15").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf15").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld16 = True Then
                                        If IsDBNull(rs.Fields("opf16").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf16").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld17 = True Then
                                        If IsDBNull(rs.Fields("opf17").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf17").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld18 = True Then
                                        If IsDBNull(rs.Fields("opf18").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf18").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld19 = True Then
                                        If IsDBNull(rs.Fields("opf19").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf19").Value)
                                        End If
                                        l = l + 1
                                    End If
                                    If OptionalFld20 = True Then
                                        If IsDBNull(rs.Fields("opf20").Value) = False Then
                                            dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf20").Value)
                                        End If
                                        l = l + 1
                                    End If


                                End If

                                ' Saved after the row is built, so the next record can tell
                                ' whether it belongs to the same voucher.
                                Vchcode = rs.Fields("vchcode").Value
                                ' Without filter 7, unapproved lines were already left out by the
                                ' SQL, so every row is added with the default colour.
                                If ReportFilters.Item(7) <> "Y" Then
                                    LItem = New ListViewItem(dsp)
                                    ' The tag holds the voucher code and series code, each
                                    ' followed by a semicolon. For example, voucher 1025 in series
                                    ' 7 gives "1025;7;", which lets other code find the voucher
                                    ' behind a row.
                                    LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                                    MastList.Items.Add(LItem)
                                Else

                                    ' With filter 7 on, lines whose PostApprovalStatus is 0 are
                                    ' included and coloured maroon, so they stand out from
                                    ' approved ones. Both kinds carry the same tag format.
                                    If rs.Fields("PostApprovalStatus").Value = 0 Then
                                        LItem = New ListViewItem(dsp)
                                        LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                                        LItem.ForeColor = Color.Maroon
                                        MastList.Items.Add(LItem)
                                    Else
                                        LItem = New ListViewItem(dsp)
                                        LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                                        MastList.Items.Add(LItem)
                                    End If
                                End If

                                ' Advancing the cursor is the only thing that ends the row loop
                                ' normally. The abort check above is the only early exit.
                                rs.MoveNext()
                            Loop

                        End If
                        ' Moves to the next configuration row. When there are several, another
                        ' pass adds columns and rows to the same grid.
                        MyLocalRs1.MoveNext()
                    Loop
                End If
            Else
                ' Without the parameter layout, the fixed columns are date, voucher number, type,
                ' the two MC names, item name, Qty and Unit. So the quantity is at index 6 and the
                ' unit at index 7, with Price and Amount at 8 and 9 when filter 4 is "Y".
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 120, HorizontalAlignment.Center)
                MastList.Columns.Add("Target MC", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Source MC", 100, HorizontalAlignment.Left)

                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Right)
                ' This uses the same filter 4 rule as the parameter layout, and the row code below
                ' checks it again before writing the two cells.
                If ReportFilters.Item(4) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                ''Optional Columns 
                If ReportFilters.Item(6) = "Y" Then
                    If ReportFilters.Item(0) = "--All Series--" Then
                        Optionalfld1 = True
                        OptionalFld2 = True
                        OptionalFld3 = True
                        OptionalFld4 = True
                        OptionalFld5 = True
                        OptionalFld6 = True
                        OptionalFld7 = True
                        OptionalFld8 = True
                        OptionalFld9 = True
                        OptionalFld10 = True
                        OptionalFld11 = True
                        OptionalFld12 = True
                        OptionalFld13 = True
                        OptionalFld14 = True
                        OptionalFld15 = True
                        OptionalFld16 = True
                        OptionalFld17 = True
                        OptionalFld18 = True
                        OptionalFld19 = True
                        OptionalFld20 = True
                        strOp1 = "Op1"
                        strOp2 = "Op2"
                        strOp3 = "Op3"
                        strOp4 = "Op4"
                        strOp5 = "Op5"
                        strOp6 = "Op6"
                        strOp7 = "Op7"
                        strOp8 = "Op8"
                        strOp9 = "Op9"
                        strOp10 = "Op10"
                        strOp11 = "Op11"
                        strOp12 = "Op12"
                        strOp13 = "Op13"
                        strOp14 = "Op14"
                        strOp15 = "Op15"
                        strOp16 = "Op16"
                        strOp17 = "Op17"
                        strOp18 = "Op18"
                        strOp19 = "Op19"
                        strOp20 = "Op20"
                    Else

                        CLS = VoucherSeriesConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 9), "OptionalWindow", 0)
                        If CLS.OptFld = 1 Then
                            Optionalfld1 = True
                        ElseIf CLS.OptFld = 2 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                        ElseIf CLS.OptFld = 3 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                        ElseIf CLS.OptFld = 4 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                        ElseIf CLS.OptFld = 5 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                        ElseIf CLS.OptFld = 6 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                        ElseIf CLS.OptFld = 7 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                        ElseIf CLS.OptFld = 8 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                        ElseIf CLS.OptFld = 9 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                        ElseIf CLS.OptFld = 10 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                        ElseIf CLS.OptFld = 11 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                        ElseIf CLS.OptFld = 12 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                        ElseIf CLS.OptFld = 13 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                        ElseIf CLS.OptFld = 14 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                        ElseIf CLS.OptFld = 15 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                        ElseIf CLS.OptFld = 16 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                            OptionalFld16 = True
                        ElseIf CLS.OptFld = 17 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                            OptionalFld16 = True
                            OptionalFld17 = True
                        ElseIf CLS.OptFld = 18 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                            OptionalFld16 = True
                            OptionalFld17 = True
                            OptionalFld18 = True
                        ElseIf CLS.OptFld = 19 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                            OptionalFld16 = True
                            OptionalFld17 = True
                            OptionalFld18 = True
                            OptionalFld19 = True
                        ElseIf CLS.OptFld = 20 Then
                            Optionalfld1 = True
                            OptionalFld2 = True
                            OptionalFld3 = True
                            OptionalFld4 = True
                            OptionalFld5 = True
                            OptionalFld6 = True
                            OptionalFld7 = True
                            OptionalFld8 = True
                            OptionalFld9 = True
                            OptionalFld10 = True
                            OptionalFld11 = True
                            OptionalFld12 = True
                            OptionalFld13 = True
                            OptionalFld14 = True
                            OptionalFld15 = True
                            OptionalFld16 = True
                            OptionalFld17 = True
                            OptionalFld18 = True
                            OptionalFld19 = True
                            OptionalFld20 = True

                        End If
                        If Optionalfld1 = True Then
                            strOp1 = CLS.udtMasterOptionalFld(0).Caption
                        End If
                        If OptionalFld2 = True Then
                            strOp2 = CLS.udtMasterOptionalFld(1).Caption
                        End If
                        If OptionalFld3 = True Then
                            strOp3 = CLS.udtMasterOptionalFld(2).Caption
                        End If
                        If OptionalFld4 = True Then
                            strOp4 = CLS.udtMasterOptionalFld(3).Caption
                        End If
                        If OptionalFld5 = True Then
                            strOp5 = CLS.udtMasterOptionalFld(4).Caption
                        End If
                        If OptionalFld6 = True Then
                            strOp6 = CLS.udtMasterOptionalFld(5).Caption
                        End If
                        If OptionalFld7 = True Then
                            strOp7 = CLS.udtMasterOptionalFld(6).Caption
                        End If
                        If OptionalFld8 = True Then
                            strOp8 = CLS.udtMasterOptionalFld(7).Caption
                        End If
                        If OptionalFld9 = True Then
                            strOp9 = CLS.udtMasterOptionalFld(8).Caption
                        End If
                        If OptionalFld10 = True Then
                            strOp10 = CLS.udtMasterOptionalFld(9).Caption
                        End If
                        If OptionalFld11 = True Then
                            strOp11 = CLS.udtMasterOptionalFld(10).Caption
                        End If
                        If OptionalFld12 = True Then
                            strOp12 = CLS.udtMasterOptionalFld(11).Caption
                        End If
                        If OptionalFld13 = True Then
                            strOp13 = CLS.udtMasterOptionalFld(12).Caption
                        End If
                        If OptionalFld14 = True Then
                            strOp14 = CLS.udtMasterOptionalFld(13).Caption
                        End If
                        If OptionalFld15 = True Then
                            strOp15 = CLS.udtMasterOptionalFld(14).Caption
                        End If
                        If OptionalFld16 = True Then
                            strOp16 = CLS.udtMasterOptionalFld(15).Caption
                        End If
                        If OptionalFld17 = True Then
                            strOp17 = CLS.udtMasterOptionalFld(16).Caption
                        End If
                        If OptionalFld18 = True Then
                            strOp18 = CLS.udtMasterOptionalFld(17).Caption
                        End If
                        If OptionalFld19 = True Then
                            strOp19 = CLS.udtMasterOptionalFld(18).Caption
                        End If
                        If OptionalFld20 = True Then
                            strOp20 = CLS.udtMasterOptionalFld(19).Caption
                        End If


                    End If

                    If Optionalfld1 = True Then
                        MastList.Columns.Add(strOp1, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld2 = True Then
                        MastList.Columns.Add(strOp2, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld3 = True Then
                        MastList.Columns.Add(strOp3, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld4 = True Then
                        MastList.Columns.Add(strOp4, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld5 = True Then
                        MastList.Columns.Add(strOp5, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld6 = True Then
                        MastList.Columns.Add(strOp6, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld7 = True Then
                        MastList.Columns.Add(strOp7, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld8 = True Then
                        MastList.Columns.Add(strOp8, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld9 = True Then
                        MastList.Columns.Add(strOp9, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld10 = True Then
                        MastList.Columns.Add(strOp10, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld11 = True Then
                        MastList.Columns.Add(strOp11, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld12 = True Then
                        MastList.Columns.Add(strOp12, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld13 = True Then
                        MastList.Columns.Add(strOp13, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld14 = True Then
                        MastList.Columns.Add(strOp14, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld15 = True Then
                        MastList.Columns.Add(strOp15, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld16 = True Then
                        MastList.Columns.Add(strOp16, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld17 = True Then
                        MastList.Columns.Add(strOp17, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld18 = True Then
                        MastList.Columns.Add(strOp18, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld19 = True Then
                        MastList.Columns.Add(strOp19, 100, HorizontalAlignment.Left)
                    End If
                    If OptionalFld20 = True Then
                        MastList.Columns.Add(strOp20, 100, HorizontalAlignment.Left)
                    End If
                End If

                ' Grid style is set after the columns are final, as in the parameter layout. No
                ' column-selection file is written on this path.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' These row-building variables are declared again because the ones above belong to
                ' the other branch of the If and are not in scope here.
                Dim dsp$()
                ReDim dsp(MastList.Columns.Count)
                Dim LItem As ListViewItem
                Dim l As Integer = 0
                Dim totamount As Double
                Dim Vchcode As Long
                Dim sQry As String
                Dim rs As ADODB.Recordset

                Dim strAllqryCond As String
                ' Holds the quantity of the current row before it is formatted and added to the
                ' footer total.
                Dim Quantity As Double

                ' Unlike the parameter layout, the rate subqueries here match only item, method,
                ' vchtype, dates and, for a specific mode, rectype. So the average rate covers all
                ' parameter combinations of an item together.
                If ReportFilters.Item(5) = "ALL" Then
                    strAllqryCond = ""
                ElseIf ReportFilters.Item(5) = "In-House" Then
                    strAllqryCond = " and v.rectype = " & 37 & ""
                ElseIf ReportFilters.Item(5) = "Purchase Requisition" Then
                    strAllqryCond = " and v.rectype = " & 38 & ""
                ElseIf ReportFilters.Item(5) = "Production Order" Then
                    strAllqryCond = " and v.rectype = " & 39 & ""
                End If


                ' Same outer query shape as the parameter layout but without the para columns.
                ' Quantities are therefore summed across parameter values within each group.
                sQry = "select postapprovalstatus , dated,vchcode,vchno,itemcode,rectype,sum(mainqty) as qty" & _
                        ",(select sum(mainqty) from vchitemref as v where v.itemcode=vchitemref.itemcode and v.method=1 and v.vchtype in(31) " & strAllqryCond & " and v.dated>=" & FromDateSel(ReportFilters.Item(1), 0, False) & _
                        " and v.dated<=" & FromDateSel(ReportFilters.Item(2), 0, False) & ") as opqty" & _
                        ",(select sum(amount) from vchitemref as v where v.itemcode=vchitemref.itemcode and v.method=1 and v.vchtype in(31)" & strAllqryCond & " and v.dated>=" & FromDateSel(ReportFilters.Item(1), 0, False) & _
                        " and v.dated<=" & FromDateSel(ReportFilters.Item(2), 0, False) & ") as amt" & _
                        ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & _
                        ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.mccode) as mcname"
                ' Here the unit subquery returns the item's v1 code itself, and the row code turns
                ' it into a name with MasterCode2Name.
                sQry = sQry + ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.itemcode) as IName" & _
                                     ",(select " & ReportFilters.Item(3) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select v1 from master1 as m where m.code=vchitemref.itemcode) as unit  "

                If Optionalfld1 = True Then
                    sQry = sQry + ",(select op1 from vchotherinfo where vchcode=vchitemref.vchcode) as opf1"
                End If
                If OptionalFld2 = True Then
                    sQry = sQry + ",(select op2 from vchotherinfo where vchcode=vchitemref.vchcode) as opf2"
                End If
                If OptionalFld3 = True Then
                    sQry = sQry + ",(select op3 from vchotherinfo where vchcode=vchitemref.vchcode) as opf3"
                End If
                If OptionalFld4 = True Then
                    sQry = sQry + ",(select op4 from vchotherinfo where vchcode=vchitemref.vchcode) as opf4"
                End If
                If OptionalFld5 = True Then
                    sQry = sQry + ",(select op5 from vchotherinfo where vchcode=vchitemref.vchcode) as opf5"
                End If
                If OptionalFld6 = True Then
                    sQry = sQry + ",(select op6 from vchotherinfo where vchcode=vchitemref.vchcode) as opf6"
                End If
                If OptionalFld7 = True Then
                    sQry = sQry + ",(select op7 from vchotherinfo where vchcode=vchitemref.vchcode) as opf7"
                End If
                If OptionalFld8 = True Then
                    sQry = sQry + ",(select op8 from vchotherinfo where vchcode=vchitemref.vchcode) as opf8"
                End If
                If OptionalFld9 = True Then
                    sQry = sQry + ",(select op9 from vchotherinfo where vchcode=vchitemref.vchcode) as opf9"
                End If
                If OptionalFld10 = True Then
                    sQry = sQry + ",(select op10 from vchotherinfo where vchcode=vchitemref.vchcode) as opf10"
                End If
                If OptionalFld11 = True Then
                    sQry = sQry + ",(select op11 from vchotherinfo where vchcode=vchitemref.vchcode) as opf11"
                End If
                If OptionalFld12 = True Then
                    sQry = sQry + ",(select op12 from vchotherinfo where vchcode=vchitemref.vchcode) as opf12"
                End If
                If OptionalFld13 = True Then
                    sQry = sQry + ",(select op13 from vchotherinfo where vchcode=vchitemref.vchcode) as opf13"
                End If
                If OptionalFld14 = True Then
                    sQry = sQry + ",(select op14 from vchotherinfo where vchcode=vchitemref.vchcode) as opf14"
                End If
                If OptionalFld15 = True Then
                    sQry = sQry + ",(select op15 from vchotherinfo where vchcode=vchitemref.vchcode) as opf15"
                End If
                If OptionalFld16 = True Then
                    sQry = sQry + ",(select op16 from vchotherinfo where vchcode=vchitemref.vchcode) as opf16"
                End If
                If OptionalFld17 = True Then
                    sQry = sQry + ",(select op17 from vchotherinfo where vchcode=vchitemref.vchcode) as opf17"
                End If
                If OptionalFld18 = True Then
                    sQry = sQry + ",(select op18 from vchotherinfo where vchcode=vchitemref.vchcode) as opf18"
                End If
                If OptionalFld19 = True Then
                    sQry = sQry + ",(select op19 from vchotherinfo where vchcode=vchitemref.vchcode) as opf19"
                End If
                If OptionalFld20 = True Then
                    sQry = sQry + ",(select op20 from vchotherinfo where vchcode=vchitemref.vchcode) as opf20"
                End If
                ' Same vchtype restriction as in the parameter layout, applied to both the outer
                ' rows and the rate subqueries.
                sQry = sQry + "  from vchitemref where vchtype in(31) "
                ' The approval filter works as in the parameter layout: without filter 7, lines
                ' with PostApprovalStatus 0 are left out in SQL.
                If ReportFilters.Item(7) <> "Y" Then
                    sQry = sQry & " and PostApprovalStatus <> 0 "
                End If
                sQry = sQry & "  and dated >= " & FromDateSel(ReportFilters.Item(1), 0, False) & "  and dated <= " & FromDateSel(ReportFilters.Item(2), 0, False) & "  "
                ''FILTER BY RECORDTYPE
                If ReportFilters.Item(5) = "ALL" Then

                ElseIf ReportFilters.Item(5) = "In-House" Then
                    sQry = sQry & " and rectype=" & 37 & ""
                ElseIf ReportFilters.Item(5) = "Purchase Requisition" Then
                    sQry = sQry & " and rectype=" & 38 & " "
                ElseIf ReportFilters.Item(5) = "Production Order" Then
                    sQry = sQry & " and rectype=" & 39 & ""
                End If

                If ReportFilters.Item(0) = "--All Series--" Then
                    sQry = sQry & ""
                Else
                    sQry = sQry & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 31) & ")  "
                End If

                sQry = sQry & "  and dated >= " & FromDateSel(ReportFilters.Item(1), 0, False) & "  and dated <= " & FromDateSel(ReportFilters.Item(2), 0, False) & "  "

                ' Grouping leaves out the twelve parameters, so an item line appears once per
                ' voucher, reference, party, mccode and approval status, whatever its parameter
                ' values.
                sQry = sQry + " group by postapprovalstatus ,itemcode,refcode,refno,vchcode,vchno,vchtype,dated,mccode,partycode,rectype order by dated,vchno,itemcode,refcode"

                ' Footer totals are reset, then the mode, series and date headings are written the
                ' same way as in the parameter layout.
                Call FooterColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                Lbl_Header2.Text = "Mode : " & ReportFilters.Item(5)
                Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

                If Comp_CompanyDateType = CalenderMiti Then
                    Lbl_Header5.Text = "From : " & AD2BS(CDate(ReportFilters.Item(1))) & " To : " & AD2BS(CDate(ReportFilters.Item(2)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
                End If
                ' -1 ensures that the first record starts a new voucher group.
                Vchcode = -1
                rs = New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(sQry, 1)
                RptRecordCnt = 1
                ' The row loop follows the same pattern as before: abort check, progress update,
                ' blank the buffer, then fill it.
                If rs.RecordCount > 0 Then
                    Do While Not rs.EOF

                        ' Checked before each record, and it jumps to the shared closing steps
                        ' when the flag is set.
                        If reportAbort Then GoTo ExitFn
                        ' The same percentage rule applies: row k of N shows k / N * 100.
                        PrgressBar.Value = RptRecordCnt / rs.RecordCount * 100
                        RptRecordCnt = RptRecordCnt + 1

                        For n% = 0 To MastList.Columns.Count - 1
                            dsp(n%) = ""
                        Next

                        ' In this layout only the first row of a voucher gets any values.
                        If Vchcode <> rs.Fields("vchcode").Value Then

                            If Comp_CompanyDateType = CalenderMiti Then
                                dsp(0) = AD2BS(CDate(rs.Fields("dated").Value))
                            Else
                                dsp(0) = Format((rs.Fields("dated").Value), "dd-MM-yyyy")
                            End If

                            dsp(1) = Trim(CStr(rs.Fields("vchno").Value))
                            If rs.Fields("rectype").Value = 37 Then
                                dsp(2) = "In-House"
                            ElseIf rs.Fields("rectype").Value = 38 Then
                                dsp(2) = "Purc. Req."
                            ElseIf rs.Fields("rectype").Value = 39 Then
                                dsp(2) = "Prd. Ord"
                            Else
                                dsp(2) = ""
                            End If
                            ' Party-code name under Target MC and mccode name under Source MC. The
                            ' source is blank for rectype 38 and 39, as in the parameter layout.
                            dsp(3) = rs.Fields("pname").Value
                            If rs.Fields("rectype").Value = 38 Or rs.Fields("rectype").Value = 39 Then
                                dsp(4) = ""
                            Else
                                dsp(4) = rs.Fields("mcname").Value
                            End If

                            ''''''''''''''''''''PARAMETERS
                            l = 5
                            ' With no parameter columns here, the item name at index 5 is followed
                            ' directly by the quantity at index 6.
                            dsp(l) = rs.Fields("iname").Value
                            l = l + 1
                            ' The average rate over the item's matching lines in the period, made
                            ' positive the same way as in the parameter layout.
                            totamount = rs.Fields("amt").Value / rs.Fields("opqty").Value
                            If totamount < 0 Then totamount = totamount * -1
                            If rs.Fields("vchcode").Value = rs.Fields("vchcode").Value Then
                                Quantity = 0
                                Quantity = Quantity + rs.Fields("qty").Value
                                ' The quantity is formatted with GetLineTotalformonlist and the
                                ' inventory quantity decimals, and written at index 6.
                                dsp(l) = GetLineTotalformonlist(Quantity, InventorySettings.QtyDecimal)
                                If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                ' The footer slot at index 6 is seeded with 0 when blank, then
                                ' accumulated and rounded to two places. Unlike the other footers,
                                ' the late-bound addition here runs without CDbl.
                                Throw_Total_Footer(l) = Roundnew(Throw_Total_Footer(l) + Quantity, 2)
                                l = l + 1
                            End If

                            ' The unit code from the query is turned into a name here, because
                            ' this layout's unit subquery returns the code, not the name.
                            dsp(l) = MasterData.MasterCode2Name(rs.Fields("unit").Value)
                            l = l + 1

                            ' Price rounded to the price decimals and amount as rate times qty
                            ' rounded to two places. The amount footer sits at index 9.
                            If ReportFilters.Item(4) = "Y" Then

                                dsp(l) = Roundnew(totamount, InventorySettings.ItemPriceDecimal)
                                l = l + 1
                                dsp(l) = Roundnew(totamount * rs.Fields("qty").Value, 2)
                                If Len(Trim((Throw_Total_Footer(l)))) = 0 Then Throw_Total_Footer(l) = 0
                                Throw_Total_Footer(l) = Roundnew(CDbl(Throw_Total_Footer(l)) + CDbl(totamount * rs.Fields("qty").Value), 2)

                                l = l + 1

                            End If

                            ''''''''''''''''''''OPTIONAL FIELD SECTION
                            If Optionalfld1 = True Then
                                If IsDBNull(rs.Fields("opf1").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf1").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld2 = True Then
                                If IsDBNull(rs.Fields("opf2").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf2").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld3 = True Then
                                If IsDBNull(rs.Fields("opf3").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf3").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld4 = True Then
                                If IsDBNull(rs.Fields("opf4").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf4").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld5 = True Then
                                If IsDBNull(rs.Fields("opf5").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf5").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld6 = True Then
                                If IsDBNull(rs.Fields("opf6").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf6").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld7 = True Then
                                If IsDBNull(rs.Fields("opf7").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf7").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld8 = True Then
                                If IsDBNull(rs.Fields("opf8").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf8").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld9 = True Then
                                If IsDBNull(rs.Fields("opf9").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf9").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld10 = True Then
                                If IsDBNull(rs.Fields("opf10").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf10").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld11 = True Then
                                If IsDBNull(rs.Fields("opf11").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf11").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld12 = True Then
                                If IsDBNull(rs.Fields("opf12").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf12").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld13 = True Then
                                If IsDBNull(rs.Fields("opf13").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf13").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld14 = True Then
                                If IsDBNull(rs.Fields("opf14").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf14").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld15 = True Then
                                If IsDBNull(rs.Fields("opf15").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf15").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld16 = True Then
                                If IsDBNull(rs.Fields("opf16").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf16").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld17 = True Then
                                If IsDBNull(rs.Fields("opf17").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf17").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld18 = True Then
                                If IsDBNull(rs.Fields("opf18").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf18").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld19 = True Then
                                If IsDBNull(rs.Fields("opf19").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf19").Value)
                                End If
                                l = l + 1
                            End If
                            If OptionalFld20 = True Then
                                If IsDBNull(rs.Fields("opf20").Value) = False Then
                                    dsp(l) = MasterData.MasterOptFldCode2Name(rs.Fields("opf20").Value)
                                End If
                                l = l + 1
                            End If
                            Vchcode = rs.Fields("vchcode").Value

                        Else
                            ' Later rows of the same voucher are added with every fixed cell
                            ' blank, through Unit and, when shown, Price and Amount. Their
                            ' quantities are not added to the footer totals.
                            dsp(0) = ""
                            dsp(1) = ""
                            dsp(2) = ""
                            dsp(3) = ""
                            dsp(4) = ""
                            l = 5
                            dsp(l) = ""
                            l = l + 1
                            dsp(l) = ""
                            l = l + 1

                            dsp(l) = ""
                            l = l + 1

                            ' The two extra blank cells keep l in step with the Price and Amount
                            ' columns when filter 4 is "Y".
                            If ReportFilters.Item(4) = "Y" Then

                                dsp(l) = ""
                                l = l + 1
                                dsp(l) = ""
                                l = l + 1

                            End If
                        End If
                        ' Recorded for every row, so the next record is compared against this
                        ' row's voucher.
                        Vchcode = rs.Fields("vchcode").Value
                        ' The display rule is the same as in the parameter layout: without filter
                        ' 7 every row uses the default colour, and with it, lines with
                        ' PostApprovalStatus 0 are shown in maroon.
                        If ReportFilters.Item(7) <> "Y" Then
                            LItem = New ListViewItem(dsp)
                            LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                            MastList.Items.Add(LItem)
                        Else

                            ' Blank continuation rows are tinted as well, because the colour
                            ' depends on each row's own approval status, not on the voucher's
                            ' first row.
                            If rs.Fields("PostApprovalStatus").Value = 0 Then
                                LItem = New ListViewItem(dsp)
                                LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                                LItem.ForeColor = Color.Maroon
                                MastList.Items.Add(LItem)
                            Else
                                LItem = New ListViewItem(dsp)
                                LItem.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("series").Value & ";"
                                MastList.Items.Add(LItem)
                            End If
                        End If
                        ' Moves the cursor forward. Reaching EOF ends the loop, and control falls
                        ' through to the closing steps.
                        rs.MoveNext()
                    Loop
                End If
            End If

        End If
' Reached by both the abort jumps and normal completion. So after every call, reportAbort is left
' True and the progress bar is hidden.
ExitFn:
        ' Leaving reportAbort True here means any loop still checking it will stop. It also means
        ' the next rebuild depends on the caller clearing it first.
        tmpentercnt = True
        reportAbort = True
        ' The progress bar is hidden even when the report finished normally. DoEvents then lets
        ' the hidden bar and the new rows repaint before the method returns.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#End Region

End Class
