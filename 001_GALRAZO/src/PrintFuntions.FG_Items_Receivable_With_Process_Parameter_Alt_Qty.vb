' Builds a print-markup table of one voucher's finished-goods lines, showing tracking number,
' process, item, up to five parameter columns, alternate quantity and due date, with a total row
' at the end. A configuration value sets how many parameter columns appear, and a config row
' supplies their captions. The voucher's rows are then queried twice: the first pass sizes each
' column to its widest text, and the second emits the cells. A heading row and a total row use the
' same widths and the same column choice, so all three parts line up. Every query runs through the
' shared Recordset2 on Connection2, which is closed before each reopen and left open on the last
' query when the function returns.
Partial Public Class PrintFuntions

    Public Function FG_Items_Receivable_With_Process_Parameter_Alt_Qty(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim QtyTot As Double = 0
        Dim tmpTrackingNo As String
        Dim tmpProName As String = "", tmpItmName As String = "", tmpDueDated As String = ""
        Dim tmpStr As String = ""
        Dim strParaname1 As String, strParaname2 As String, strParaname3 As String, strParaname4 As String, strParaname5 As String
        Dim tmpPara1 As String = "", tmpPara2 As String = "", tmpPara3 As String = "", tmpPara4 As String = "", tmpPara5 As String = ""
        Dim tmpHead As String = ""
        Dim tmpTot As String = ""
        Dim TRCODE As Double
        Dim tmpPCWidth1, tmpPCWidth2, tmpPCWidth3, tmpPCWidth4, tmpPCWidth5 As Double
        Dim TrackingCWidth As Double
        Dim CWidth As Double
        Dim ProcessCWidth As Double
        Dim ItemCWidth As Double
        Dim tmpDProcNm As String
        Dim GreyType As Double
        Dim adoTmp As New ADODB.Recordset, tmpSQL1 As String
        Dim tmpSQL As String
        ' GreyType comes from column v25 of this configuration row. If the row is absent, GreyType
        ' stays 0 and no parameter columns are printed.
        tmpSQL1 = "Select v25 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpSQL1, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            GreyType = Recordset2.Fields("v25").Value
        End If

        ' These are minimum widths. The first pass below only ever widens them.
        CWidth = 10
        ProcessCWidth = 12
        ItemCWidth = 10
        TrackingCWidth = 11

        ' Parameter widths start at zero so that the caption lengths and then the row values
        ' decide them.
        tmpPCWidth1 = 0
        tmpPCWidth2 = 0
        tmpPCWidth3 = 0
        tmpPCWidth4 = 0
        tmpPCWidth5 = 0
        strParaname1 = ""
        strParaname2 = ""
        strParaname3 = ""
        strParaname4 = ""
        strParaname5 = ""


        ' Only the first row of the itemgrpcode = -1 configuration is read. It provides the
        ' captions for the five parameter headings.
        tmpSQL1 = "select p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1 "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpSQL1, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            strParaname1 = Recordset2.Fields("p1").Value
            strParaname2 = Recordset2.Fields("p2").Value
            strParaname3 = Recordset2.Fields("p3").Value
            strParaname4 = Recordset2.Fields("p4").Value
            strParaname5 = Recordset2.Fields("p5").Value
        End If
        ' Seeding each width with its caption length makes the heading fit even when every value
        ' in that column is shorter or blank.
        If tmpPCWidth1 <= Len(strParaname1) Then tmpPCWidth1 = Len(strParaname1)
        If tmpPCWidth2 <= Len(strParaname2) Then tmpPCWidth2 = Len(strParaname2)
        If tmpPCWidth3 <= Len(strParaname3) Then tmpPCWidth3 = Len(strParaname3)
        If tmpPCWidth4 <= Len(strParaname4) Then tmpPCWidth4 = Len(strParaname4)
        If tmpPCWidth5 <= Len(strParaname5) Then tmpPCWidth5 = Len(strParaname5)

        ' Subselects turn codes into display names, and the tracking text comes from VchItemRef
        ' with Method = 1. Ordering by srno keeps the rows in the same order in both passes.
        tmpSQL = "select DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName,"
        tmpSQL = tmpSQL & "(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,"
        tmpSQL = tmpSQL & "(select T1 from VchItemRef where RefCode=trackfinishgoods.RefCode and Method=1) as TrackingNo,"
        tmpSQL = tmpSQL & "v1,v2,v3,par1,par2,par3,par4,par5 from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                ' In this sizing pass the quantity keeps its sign, and its string form is what
                ' gets measured.
                QtyTot = FormatAmount2(Recordset2.Fields("v2").Value, 2)
                If Not (IsDBNull(Recordset2.Fields("ProcessName").Value)) Then tmpProName = Recordset2.Fields("ProcessName").Value
                If Not (IsDBNull(Recordset2.Fields("ItemName").Value)) Then tmpItmName = Recordset2.Fields("ItemName").Value
                If Not (IsDBNull(Recordset2.Fields("DueDated").Value)) Then tmpDueDated = Format(Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                If Not (IsDBNull(Recordset2.Fields("par1").Value)) Then tmpPara1 = MasterParameterCode2Name(Recordset2.Fields("par1").Value)
                If Not (IsDBNull(Recordset2.Fields("par2").Value)) Then tmpPara2 = MasterParameterCode2Name(Recordset2.Fields("par2").Value)
                If Not (IsDBNull(Recordset2.Fields("par3").Value)) Then tmpPara3 = MasterParameterCode2Name(Recordset2.Fields("par3").Value)
                If Not (IsDBNull(Recordset2.Fields("par4").Value)) Then tmpPara4 = MasterParameterCode2Name(Recordset2.Fields("par4").Value)
                If Not (IsDBNull(Recordset2.Fields("par5").Value)) Then tmpPara5 = MasterParameterCode2Name(Recordset2.Fields("par5").Value)
                If Not (IsDBNull(Recordset2.Fields("TrackingNo").Value)) Then tmpTrackingNo = Recordset2.Fields("TrackingNo").Value

                ' Each "<=" test keeps a running maximum. For example, a process name of 20
                ' characters raises ProcessCWidth from 12 to 20, and the padding step below makes
                ' it 22. A quantity string of 8 characters leaves CWidth at 10.
                If CWidth <= Len(CStr(QtyTot)) Then CWidth = Len(CStr(QtyTot))
                If ProcessCWidth <= Len(tmpProName) Then ProcessCWidth = Len(tmpProName)
                If ItemCWidth <= Len(tmpItmName) Then ItemCWidth = Len(tmpItmName)
                If tmpPCWidth1 <= Len(tmpPara1) Then tmpPCWidth1 = Len(tmpPara1)
                If tmpPCWidth2 <= Len(tmpPara2) Then tmpPCWidth2 = Len(tmpPara2)
                If tmpPCWidth3 <= Len(tmpPara3) Then tmpPCWidth3 = Len(tmpPara3)
                If tmpPCWidth4 <= Len(tmpPara4) Then tmpPCWidth4 = Len(tmpPara4)
                If tmpPCWidth5 <= Len(tmpPara5) Then tmpPCWidth5 = Len(tmpPara5)

                If TrackingCWidth <= Len(tmpTrackingNo) Then TrackingCWidth = Len(tmpTrackingNo)

                Recordset2.MoveNext()
            Loop
        End If
        ' Every measured column gets two extra characters of padding so that adjacent cells do not
        ' touch.
        CWidth = CWidth + 2
        ProcessCWidth = ProcessCWidth + 2
        ItemCWidth = ItemCWidth + 2
        tmpPCWidth1 = tmpPCWidth1 + 2
        tmpPCWidth2 = tmpPCWidth2 + 2
        tmpPCWidth3 = tmpPCWidth3 + 2
        tmpPCWidth4 = tmpPCWidth4 + 2
        tmpPCWidth5 = tmpPCWidth5 + 2
        TrackingCWidth = TrackingCWidth + 2
        If Recordset2.State = 1 Then Recordset2.Close()
        ' The same query is reopened because the first pass left the recordset at EOF. Rows come
        ' back in the same srno order as when they were measured.
        Recordset2.Open(tmpSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tmpDProcNm = ""
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                QtyTot = FormatAmount2(Recordset2.Fields("v2").Value, 2)
                ' Rows show the quantity without its sign, and the total below sums the same
                ' absolute values.
                If Recordset2.Fields("v2").Value < 0 Then QtyTot = FormatAmount2((Recordset2.Fields("v2").Value * (-1)), 2)

                ' The Else branches reset each value, so a null field prints blank instead of
                ' repeating the previous row's text.
                If Not (IsDBNull(Recordset2.Fields("ProcessName").Value)) Then tmpProName = Recordset2.Fields("ProcessName").Value Else tmpProName = ""
                If Not (IsDBNull(Recordset2.Fields("ItemName").Value)) Then tmpItmName = Recordset2.Fields("ItemName").Value Else tmpItmName = ""
                If Not (IsDBNull(Recordset2.Fields("DueDated").Value)) Then tmpDueDated = Format(Recordset2.Fields("DueDated").Value, "dd-MM-yyyy") Else tmpDueDated = ""

                If Not (IsDBNull(Recordset2.Fields("par1").Value)) Then tmpPara1 = MasterParameterCode2Name(Recordset2.Fields("par1").Value) Else tmpPara1 = ""
                If Not (IsDBNull(Recordset2.Fields("par2").Value)) Then tmpPara2 = MasterParameterCode2Name(Recordset2.Fields("par2").Value) Else tmpPara2 = ""
                If Not (IsDBNull(Recordset2.Fields("par3").Value)) Then tmpPara3 = MasterParameterCode2Name(Recordset2.Fields("par3").Value) Else tmpPara3 = ""
                If Not (IsDBNull(Recordset2.Fields("par4").Value)) Then tmpPara4 = MasterParameterCode2Name(Recordset2.Fields("par4").Value) Else tmpPara4 = ""
                If Not (IsDBNull(Recordset2.Fields("par5").Value)) Then tmpPara5 = MasterParameterCode2Name(Recordset2.Fields("par5").Value) Else tmpPara5 = ""

                If Not (IsDBNull(Recordset2.Fields("TrackingNo").Value)) Then tmpTrackingNo = Recordset2.Fields("TrackingNo").Value Else tmpTrackingNo = ""


                ' Each cell is emitted as a {TEXT,value,width,alignment} token. Text columns use L
                ' alignment.
                tmpStr = tmpStr & "{TEXT," & tmpTrackingNo & "," & TrackingCWidth & ",L}"

                tmpStr = tmpStr & "{TEXT," & tmpProName & "," & ProcessCWidth & ",L}"

                tmpStr = tmpStr & "{TEXT," & tmpItmName & "," & ItemCWidth & ",L}"

                ' GreyType chooses how many parameter columns follow, from 1 to 5, always starting
                ' at the first. The heading and total rows repeat the same branch chain so the
                ' columns stay aligned. Any value outside 1 to 5 adds no parameter cells.
                If GreyType = 1 Then
                    tmpStr = tmpStr & "{TEXT," & tmpPara1 & "," & tmpPCWidth1 & ",L}"
                ElseIf GreyType = 2 Then
                    tmpStr = tmpStr & "{TEXT," & tmpPara1 & "," & tmpPCWidth1 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara2 & "," & tmpPCWidth2 & ",L}"
                ElseIf GreyType = 3 Then
                    tmpStr = tmpStr & "{TEXT," & tmpPara1 & "," & tmpPCWidth1 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara2 & "," & tmpPCWidth2 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara3 & "," & tmpPCWidth3 & ",L}"
                ElseIf GreyType = 4 Then
                    tmpStr = tmpStr & "{TEXT," & tmpPara1 & "," & tmpPCWidth1 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara2 & "," & tmpPCWidth2 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara3 & "," & tmpPCWidth3 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara4 & "," & tmpPCWidth4 & ",L}"
                ElseIf GreyType = 5 Then
                    tmpStr = tmpStr & "{TEXT," & tmpPara1 & "," & tmpPCWidth1 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara2 & "," & tmpPCWidth2 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara3 & "," & tmpPCWidth3 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara4 & "," & tmpPCWidth4 & ",L}"
                    tmpStr = tmpStr & "{TEXT," & tmpPara5 & "," & tmpPCWidth5 & ",L}"
                End If
                ' The quantity is right-aligned in the measured width. The due date uses a fixed
                ' 15-character centred cell that the sizing pass never measured.
                tmpStr = tmpStr & "{TEXT," & QtyTot & "," & CWidth & ",R}"

                tmpStr = tmpStr & "{TEXT," & tmpDueDated & ",15,C}"

                ' Each voucher row ends with CRLF, so the rows accumulate line by line in tmpStr.
                tmpStr = tmpStr & vbCrLf
                Recordset2.MoveNext()
            Loop
        End If
        ' The heading is wrapped in bold markers and uses the padded widths from the sizing pass.
        ' Parameter headings print the configured captions.
        tmpHead = "{BOLD_ON}"
        tmpHead = tmpHead & "{TEXT,Tracking ID," & TrackingCWidth & ",L}"
        tmpHead = tmpHead & "{TEXT,Process Name," & ProcessCWidth & ",L}"
        tmpHead = tmpHead & "{TEXT,Item Name," & ItemCWidth & ",L}"
        If GreyType = 1 Then
            tmpHead = tmpHead & "{TEXT," & strParaname1 & "," & tmpPCWidth1 & ",L}"
        ElseIf GreyType = 2 Then
            tmpHead = tmpHead & "{TEXT," & strParaname1 & "," & tmpPCWidth1 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname2 & "," & tmpPCWidth2 & ",L}"
        ElseIf GreyType = 3 Then
            tmpHead = tmpHead & "{TEXT," & strParaname1 & "," & tmpPCWidth1 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname2 & "," & tmpPCWidth2 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname3 & "," & tmpPCWidth3 & ",L}"
        ElseIf GreyType = 4 Then
            tmpHead = tmpHead & "{TEXT," & strParaname1 & "," & tmpPCWidth1 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname2 & "," & tmpPCWidth2 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname3 & "," & tmpPCWidth3 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname4 & "," & tmpPCWidth4 & ",L}"
        ElseIf GreyType = 5 Then
            tmpHead = tmpHead & "{TEXT," & strParaname1 & "," & tmpPCWidth1 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname2 & "," & tmpPCWidth2 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname3 & "," & tmpPCWidth3 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname4 & "," & tmpPCWidth4 & ",L}"
            tmpHead = tmpHead & "{TEXT," & strParaname5 & "," & tmpPCWidth5 & ",L}"
        End If
        ' The quantity column is labelled "Alt. Qty" and holds the v2 values.
        tmpHead = tmpHead & "{TEXT,Alt. Qty," & CWidth & ",R}"
        tmpHead = tmpHead & "{TEXT,Due Date,15,C}"
        ' A full-width horizontal line separates the heading from the rows.
        tmpHead = tmpHead & "{BOLD_OFF}{HORIZ_LINE_FULL} " & vbCrLf

        ' TRCODE holds the quantity total. It stays 0 when the voucher has no rows, because SUM
        ' then returns NULL and the IsDBNull check skips the assignment.
        TRCODE = 0
        ' The database sums absolute values, which matches the unsigned per-row figures. For
        ' example, rows of -3 and 5 print 3 and 5, and the total is 8.
        tmpSQL = "select sum(abs(v2)) as MT  from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpSQL, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            Do While Recordset2.EOF = False
                If Not IsDBNull(Recordset2.Fields("MT").Value) Then TRCODE = FormatAmount2(Recordset2.Fields("MT").Value, 2)
                Recordset2.MoveNext()
            Loop
        End If
        ' The total row opens with a rule. It then fills every non-quantity column with an empty
        ' cell of the same width, so the total sits directly under the quantity column.
        tmpTot = tmpTot & "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf
        tmpTot = tmpTot & "{TEXT,Total," & TrackingCWidth & ",L}"
        tmpTot = tmpTot & "{TEXT,," & ProcessCWidth & ",L}"
        tmpTot = tmpTot & "{TEXT,," & ItemCWidth & ",L}"
        If GreyType = 1 Then
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth1 & ",L}"
        ElseIf GreyType = 2 Then
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth1 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth2 & ",L}"
        ElseIf GreyType = 3 Then
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth1 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth2 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth3 & ",L}"
        ElseIf GreyType = 4 Then
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth1 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth2 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth3 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth4 & ",L}"
        ElseIf GreyType = 5 Then
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth1 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth2 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth3 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth4 & ",L}"
            tmpTot = tmpTot & "{TEXT,," & tmpPCWidth5 & ",L}"
        End If
        tmpTot = tmpTot & "{TEXT," & TRCODE & "," & CWidth & ",R}"
        ' An empty centred cell fills the due-date column on the total line.
        tmpTot = tmpTot & "{TEXT,,15,C}"
        tmpTot = tmpTot & "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf

        ' The heading is placed first, then the rows, then the total row. All three parts were
        ' built with identical column widths.
        FG_Items_Receivable_With_Process_Parameter_Alt_Qty = tmpHead & "" & tmpStr & "" & tmpTot
    End Function

End Class
