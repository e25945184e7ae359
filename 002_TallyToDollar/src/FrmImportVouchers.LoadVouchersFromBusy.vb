' Imports voucher series from a shared XML document and logs the progress to text files in the
' application folder. LoadVouchersFromBusy reads the series names stored under a voucher type in
' DollarTbSeriesMast. For each series it scans the children of BODY|IMPORTDATA|REQUESTDATA and
' keeps those whose VCHTYPE matches the series. It may reclassify each voucher's type from its
' view and first inventory entry, then hands vouchers dated inside the form's date range to
' SaveInventoryVoucher or SaveAccountingVoucher. SaveTextFile appends one line per call, and
' GetChild reads a child's content as a string that is never null.
Imports ADODB
Imports Chilkat_v9_5_0

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only as part of the name of the log file that receives Err.Description after each
    ''' voucher save.
    ''' </summary>
    Dim ErrorHead As Integer

    ''' <summary>
    ''' P_VoucherNo comes in as the parent voucher type name and is then reused for each series
    ''' name. P_MasterType is the starting type code for every voucher. On Error Resume Next means a
    ''' failing statement is skipped and execution goes on with whatever values are already set.
    ''' </summary>
    Private Sub LoadVouchersFromBusy(P_MasterType As Integer, _
                                     P_VoucherNo As String, _
                                     Optional SelectedOnly As String = "-1")

        On Error Resume Next
        Dim DblTemp As Integer = 1
        Dim TallyDatafilePAth As String
        Dim AcRs1 As ADODB.Recordset
        Dim Remarks As String = ""


        Dim MasterTyp As String

        MasterTyp = P_VoucherNo
        ' Deletes the previous log for this voucher type so the "Start" line begins a fresh file;
        ' if no file exists, the error is ignored.
        Kill(My.Application.Info.DirectoryPath & "\" & MasterTyp & ".txt")

        AcRs1 = New ADODB.Recordset
        AcRs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled so the name stays one SQL string literal; a client cursor
        ' gives the RecordCount that the next check reads.
        AcRs1.Open("Select SeriesName,SeriesParent From DollarTbSeriesMast  Where SeriesParent='" & Replace(P_VoucherNo, "'", "''") & "' Order By SeriesName ", _
                    MyAtConn, _
                    ADODB.CursorTypeEnum.adOpenDynamic, _
                    ADODB.LockTypeEnum.adLockBatchOptimistic)

        SaveTextFile(MasterTyp, "Start")

        ' With no series rows, only the "Start" line is logged and nothing is imported.
        If AcRs1.RecordCount = 0 Then
            Exit Sub
        End If


        ' The copy is named from the current time, so each run writes a separate file under "Temp.
        ' File".
        TallyDatafilePAth = My.Application.Info.DirectoryPath & "\Temp. File\" & "XML_" & Format(Now(), "dd_MM_yyyy hh_mm_ss") & ".xml"
        FileCopy(TallyXMlFile, TallyDatafilePAth)

        Dim LoaXml As ChilkatXml


        Dim PXML As ChilkatXml

        LoaXml = New ChilkatXml
        PXML = New ChilkatXml

        LoaXml.Clear()
        ' From here on, the code reads the shared XML_Public document, not the new instance.
        LoaXml = XML_Public


        PXML = LoaXml.GetChildWithTag("BODY|IMPORTDATA|REQUESTDATA")

        ' The inner loop walks every REQUESTDATA child once per series row, so vouchers are
        ' grouped by series in the order of SeriesName.
        Do While AcRs1.EOF = False
            If QuitProcess() = True Then Exit Sub
            P_VoucherNo = AcRs1.Fields("SeriesName").Value
            VoucherFound = True
            SaveTextFile(MasterTyp, "SeriesName Found" & P_VoucherNo)
            lblVchDetails.Text = "Checking Voucher  " & AcRs1.Fields("SeriesParent").Value & "  , Voucher Series " & AcRs1.Fields("SeriesName").Value
            lblVchDetails.Visible = True
            ' Lets the labels repaint and queued form events run before the next QuitProcess
            ' check.
            Application.DoEvents()

            Dim ChildXML As String


            Dim ImportType As Integer
            Dim ChildDate As Date

            Dim StDate As Date

            Dim StrEnDate As String
            Dim StrStDate As String

            Dim AcEnd As Boolean

            StDate = Now
            StrEnDate = Now
            StrStDate = ""

            StDate = GetDate(txtStartDate.Text)
            StrEnDate = GetDate(txtEndDate.Text)

            Dim ChildVoucherDate As String
            Dim VoucherNumber As String
            Dim DeleteVoucher As String
            Dim VoucherView As String


            ImportType = 0

            SaveTextFile(MasterTyp, PXML.DebugLogFilePath)

            ' Progress: with 3 children, child index 0 gives (1/3)*100 = 33.3, stored as 33; the
            ' last child gives 100.
            For DblTemp = 0 To PXML.NumChildren - 1
                If QuitProcess() = True Then Exit Sub
                ProgressBar1.Value = ((DblTemp + 1) / PXML.NumChildren) * 100
                Application.DoEvents()

                ChildXML = ""
                ChildVoucherDate = ""
                VoucherNumber = ""
                VoucherView = ""
                AcEnd = False


                ChildXML = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetAttrValue("VCHTYPE")
                VoucherView = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetAttrValue("OBJVIEW")
                DeleteVoucher = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetAttrValue("ACTION")
                ' Reset on every child so a reclassification of one voucher never carries over to
                ' the next.
                ImportType = P_MasterType

                SaveTextFile(MasterTyp, DblTemp & "." & UCase(ChildXML))

                If UCase(ChildXML) = UCase(P_VoucherNo) Then


                    ChildVoucherDate = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetChildContent("DATE")
                    ' Reads DATE as yyyyMMdd: the first four characters give the year, characters
                    ' five and six give the month, and the last two give the day.
                    ChildDate = DateSerial(Strings.Left(ChildVoucherDate, 4), Strings.Left(Strings.Right(ChildVoucherDate, 4), 2), Strings.Right(ChildVoucherDate, 2))
                    SaveTextFile(MasterTyp, DblTemp & "========================================")
                    SaveTextFile(MasterTyp, DblTemp & ".Start Import")

                    ' Master types 3 and 10 in accounting view set AcEnd, so these vouchers are
                    ' logged but never saved.
                    If ImportType = 3 And VoucherView = "Accounting Voucher View" Then
                        ImportType = 0
                        AcEnd = True
                    End If

                    If ImportType = 10 And VoucherView = "Accounting Voucher View" Then
                        ImportType = 0
                        AcEnd = True
                    End If

                    ' When the first inventory entry has no stock item name, type 3 becomes 18. If
                    ' there is no inventory entry at all, the failed call leaves StockItem empty
                    ' and gives the same result. The GoTo skips the invoice-view checks below.
                    If ImportType = 3 Then
                        Dim StockItem As String

                        StockItem = ""
                        StockItem = ""
                        Dim NumStockItem As Integer

                        NumStockItem = 0
                        NumStockItem = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").NumChildrenHavingTag("ALLINVENTORYENTRIES.LIST")

                        Dim _ALLINVENTORYENTRIES As ChilkatXml
                        _ALLINVENTORYENTRIES = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetNthChildWithTag("ALLINVENTORYENTRIES.LIST", 0)

                        StockItem = _ALLINVENTORYENTRIES.GetChildContent("STOCKITEMNAME")

                        If StockItem.Length = 0 Then
                            ImportType = 18
                            '--credit note
                            GoTo SkipEveryThing
                        End If

                    End If


                    If ImportType = 10 Then
                        Dim StockItem As String

                        StockItem = ""
                        StockItem = ""
                        Dim NumStockItem As Integer

                        NumStockItem = 0
                        NumStockItem = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").NumChildrenHavingTag("ALLINVENTORYENTRIES.LIST")

                        Dim _ALLINVENTORYENTRIES As ChilkatXml
                        _ALLINVENTORYENTRIES = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetNthChildWithTag("ALLINVENTORYENTRIES.LIST", 0)

                        StockItem = _ALLINVENTORYENTRIES.GetChildContent("STOCKITEMNAME")

                        If StockItem.Length = 0 Then
                            ImportType = 17
                            '--debit note
                            GoTo SkipEveryThing
                        End If

                    End If

                    ' A voucher that enters as 17 in invoice view moves to 10 when its first
                    ' inventory entry names a stock item. The same rule moves 18 to 3 further
                    ' down. Example: master 18, invoice view, stock item present, gives 3 and is
                    ' saved as an inventory voucher.
                    If ImportType = 17 And VoucherView = "Invoice Voucher View" Then
                        Dim StockItem1 As String

                        StockItem1 = ""
                        StockItem1 = ""
                        Dim NumStockItem1 As Integer

                        NumStockItem1 = 0
                        NumStockItem1 = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").NumChildrenHavingTag("ALLINVENTORYENTRIES.LIST")

                        Dim _ALLINVENTORYENTRIES1 As ChilkatXml
                        _ALLINVENTORYENTRIES1 = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetNthChildWithTag("ALLINVENTORYENTRIES.LIST", 0)

                        StockItem1 = _ALLINVENTORYENTRIES1.GetChildContent("STOCKITEMNAME")

                        If StockItem1.Length = 0 Then
                            ImportType = 17
                        Else
                            ImportType = 10
                        End If
                    End If


                    If ImportType = 18 And VoucherView = "Invoice Voucher View" Then
                        Dim StockItem3 As String

                        StockItem3 = ""
                        StockItem3 = ""
                        Dim NumStockItem3 As Integer

                        NumStockItem3 = 0
                        NumStockItem3 = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").NumChildrenHavingTag("ALLINVENTORYENTRIES.LIST")

                        Dim _ALLINVENTORYENTRIES2 As ChilkatXml
                        _ALLINVENTORYENTRIES2 = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetNthChildWithTag("ALLINVENTORYENTRIES.LIST", 0)

                        StockItem3 = _ALLINVENTORYENTRIES2.GetChildContent("STOCKITEMNAME")

                        If StockItem3.Length = 0 Then
                            ImportType = 18
                        Else
                            ImportType = 3
                        End If
                    End If


' Reached both by the GoTo jumps and by falling through, so every matching voucher gets its date
' logged.
SkipEveryThing:
                    SaveTextFile(MasterTyp, DblTemp & ".VchDate " & ChildDate)

                    ' The DateDiff tests include both ends: a voucher dated exactly on the start
                    ' or end date is saved.
                    If AcEnd = False And DateDiff("d", StDate, ChildDate) >= 0 And DateDiff("d", ChildDate, StrEnDate) >= 0 Then
                        VoucherNumber = PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER").GetChildContent("VOUCHERNUMBER")

                        lblStatus.Text = "Please Wait While Saving " & P_VoucherNo & " Voucher   (" & DblTemp + 1 & " Out Of " & PXML.NumChildren & ")"
                        lblVchDetails.Text = "VchNo :  " & VoucherNumber.ToString.Trim & "    ,   Date   : " & Format(ChildDate, "dd-MM-yyy")
                        lblVchDetails.Tag = lblVchDetails.Text

                        ' Records the index of the voucher now being saved in a field the rest of
                        ' the form can read.
                        CurrentRunningPosition = DblTemp

                        SaveTextFile(MasterTyp, DblTemp & ".ImportVchType " & ImportType)

                        ' Codes 5 and 8, and any code not listed, are logged but not saved.
                        Select Case ImportType
                            Case 2 To 4, 9 To 13, 26, 27
                                SaveInventoryVoucher(PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER"), P_VoucherNo, ChildDate, _
                                                    ImportType, _
                                                    GetVchType2Name(ImportType), DeleteVoucher)


                            Case 5, 8

                            Case 14 To 19
                                SaveAccountingVoucher(PXML.GetChild(DblTemp).GetChildWithTag("VOUCHER"), P_VoucherNo, ChildDate, _
                                                    ImportType, _
                                                    GetVchType2Name(ImportType), DeleteVoucher)
                        End Select
                        ' Logged after every save attempt, whether or not an error was raised.
                        SaveTextFile("Error at " & ErrorHead, _
                                 "Saving Error " & Err.Description)

                    End If


                    SaveTextFile(MasterTyp, DblTemp & "========================================")

                End If
            Next DblTemp


            AcRs1.MoveNext()

        Loop
        ' Forcing a collection and waiting for finalizers releases the XML and recordset wrappers
        ' before the form continues.
        PXML = Nothing

        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub


    ''' <summary>
    ''' Opens the file in append mode, writes one line and closes it on every call, so a log
    ''' survives if the import stops partway. Any write failure is dropped silently.
    ''' </summary>
    Private Sub SaveTextFile(ByVal P_FileName, ByVal P_Text)
        On Error Resume Next
        Dim objWTextFile As System.IO.StreamWriter

        objWTextFile = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\" & P_FileName & ".txt", True)
        objWTextFile.WriteLine(P_Text)
        objWTextFile.Close()
    End Sub

    ''' <summary>
    ''' Returns "" when the content is null or when the call fails, for example on a Nothing node,
    ''' so callers can always test Length.
    ''' </summary>
    Private Function GetChild(ByVal XML As ChilkatXml, ByVal P_Field As String) As String
        On Error Resume Next

        GetChild = ""

        GetChild = XML.GetChildContent(P_Field)
        If GetChild = vbNullString Then GetChild = ""

    End Function

End Class
