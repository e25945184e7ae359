' Builds a fixed-width print block listing a voucher's finished-goods tracking rows, and looks up
' one reference number for a voucher item. The main function reads a configuration value to decide
' how many of five parameter columns to show. It scans the voucher's trackfinishgoods rows once to
' size every column to its widest value, then reopens the same query to write one line per row. A
' bold header goes before the rows and a total line after them, and that total comes from a
' separate sum query. Every query runs through the single shared DatabaseHandles.Recordset2 on
' Connection2 and closes it before reopening, so no two reads can overlap and any caller iterating
' Recordset2 loses its rows.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the header, then one line per trackfinishgoods row of voucher TMPVCHCODE ordered by
    ''' srno, then a total line. The result contains brace tokens such as {TEXT,value,width,align},
    ''' {BOLD_ON} and {HORIZ_LINE_FULL}.
    ''' </summary>
    Function FG_Items_Receivable_With_Process_Parameter_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Holds a value from 1 to 5 that selects how many parameter columns print, from one up to
        ' five. Any other value, including 0 when the configuration row is missing, prints no
        ' parameter column at all.
        Dim Parameter_Drop_Down_To_Text_Option As Double
        Dim TrackingNo As String
        Dim TMPDueDate As String
        Dim TMPItemName As String
        Dim TotalStr2 As String
        Dim opr As ADODB.Recordset
        ' Par1 to Par5 hold the header captions from parameterconfig. par11 to par15 hold each
        ' row's parameter names, which MasterParameterCode2Name resolves.
        Dim Par1, Par2, Par3, Par4, Par5 As String
        Dim par11, par12, par13, par14, par15 As String
        Dim ProcessName As String
        Dim str9 As String
        Dim str8 As String
        Dim Qty As Double = 0
        ProcessName = ""
        TMPItemName = ""
        TMPDueDate = ""
        par11 = ""
        par12 = ""
        par13 = ""
        par14 = ""
        par15 = ""

        Dim PrintStr5 As String
        Dim PrintStrTotal As String = ""
        PrintStr5 = ""
        ' These are column widths in characters: Gross1 is item name, Gross2 is process name,
        ' Gross3 to Gross7 are parameters 1 to 5, and Gross8 (declared below) is quantity.
        ' Item_Name_Size sizes the tracking-number column.
        Dim Gross1, Gross2, Gross3, Gross4, Gross5, Gross6, Gross7 As Double
        Dim Termsstr As String = ""

        ' Reads option v25 from the Configuration2 row where masterCode is 6 and MasterType is 6.
        ' If there is no row, the option stays 0.
        str9 = "Select v25 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        Dim Item_Name_Size, Gross8 As Double
        opr = New ADODB.Recordset
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(str9, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Parameter_Drop_Down_To_Text_Option = DatabaseHandles.Recordset2.Fields("v25").Value
        End If

        ' Sets starting minimum widths that are at least as long as the fixed header captions. For
        ' example, "Process Name" has 12 characters and "Tracking ID" has 11.
        Gross8 = 10
        Gross2 = 12
        Gross1 = 10
        Item_Name_Size = 11

        Gross3 = 0
        Gross4 = 0
        Gross5 = 0
        Gross6 = 0
        Gross7 = 0

        Par1 = ""
        Par2 = ""
        Par3 = ""
        Par4 = ""
        Par5 = ""

        ' The itemgrpcode -1 row supplies the parameter captions for the header. If that row is
        ' missing, the captions stay empty and the parameter widths start from 0.
        str9 = "select p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(str9, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Par1 = DatabaseHandles.Recordset2.Fields("p1").Value
            Par2 = DatabaseHandles.Recordset2.Fields("p2").Value
            Par3 = DatabaseHandles.Recordset2.Fields("p3").Value
            Par4 = DatabaseHandles.Recordset2.Fields("p4").Value
            Par5 = DatabaseHandles.Recordset2.Fields("p5").Value
        End If

        ' Seeds each parameter width with its caption length so the header text fits. For example,
        ' a caption "Colour" makes Gross3 equal 6 before any row is measured.
        If Gross3 <= Len(Par1) Then Gross3 = Len(Par1)
        If Gross4 <= Len(Par2) Then Gross4 = Len(Par2)
        If Gross5 <= Len(Par3) Then Gross5 = Len(Par3)
        If Gross6 <= Len(Par4) Then Gross6 = Len(Par4)
        If Gross7 <= Len(Par5) Then Gross7 = Len(Par5)

        ' Subqueries supply the item and process names from master1 and the tracking number T1
        ' from VchItemRef where Method is 1. Column v3 is the quantity.
        str8 = "select DueDated,(select name from master1 where code=trackfinishgoods.itemcode) as ItemName,"
        str8 = str8 + "(select name from master1 where code=trackfinishgoods.Processcode) as ProcessName,"
        str8 = str8 + "(select T1 from VchItemRef where RefCode=trackfinishgoods.RefCode and Method=1) as TrackingNo,"
        str8 = str8 + "v1,v2,v3,par1,par2,par3,par4,par5 from trackfinishgoods where vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(str8, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' This first pass only measures. It widens each column to its longest value and prints
            ' nothing.
            Do While DatabaseHandles.Recordset2.EOF = False

                ' Passes v3 through FormatAmount2 with 2 and back to Double, and the width below
                ' measures CStr of that result. For example, 12.50 becomes "12.5", which is 4
                ' characters.
                Qty = CDbl(NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("v3").Value), 2))
                ' Fields are not cleared between rows in this pass, so a NULL keeps the previous
                ' row's value. That value has already been measured, so the widths come out the
                ' same.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    ProcessName = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPItemName = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPDueDate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par1").Value) Then
                    par11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par1").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par2").Value) Then
                    par12 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par2").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par3").Value) Then
                    par13 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par3").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par4").Value) Then
                    par14 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par4").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par5").Value) Then
                    par15 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par5").Value)
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingNo").Value) Then
                    TrackingNo = DatabaseHandles.Recordset2.Fields("TrackingNo").Value
                End If
                ' Each check keeps the running maximum. The quantity is measured with its sign
                ' here, but the second pass prints the absolute value, so a negative quantity can
                ' leave this column one character wider than its text.
                If Gross8 <= Len(CStr(Qty)) Then
                    Gross8 = Len(CStr(Qty))
                End If

                If Gross2 <= Len(ProcessName) Then
                    Gross2 = Len(ProcessName)
                End If

                If Gross1 <= Len(TMPItemName) Then
                    Gross1 = Len(TMPItemName)
                End If

                If Gross3 <= Len(par11) Then
                    Gross3 = Len(par11)
                End If
                If Gross4 <= Len(par12) Then
                    Gross4 = Len(par12)
                End If
                If Gross5 <= Len(par13) Then
                    Gross5 = Len(par13)
                End If
                If Gross6 <= Len(par14) Then
                    Gross6 = Len(par14)
                End If
                If Gross7 <= Len(par15) Then
                    Gross7 = Len(par15)
                End If
                ' TrackingNo starts as Nothing, and Len of Nothing is 0 in Visual Basic. So a
                ' voucher with no tracking numbers keeps this width at 11.
                If Item_Name_Size <= Len(TrackingNo) Then
                    Item_Name_Size = Len(TrackingNo)
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If

        ' Adds two characters of padding to every measured width. For example, a longest process
        ' name of 15 characters gives Gross2 = 17. The due-date column stays at a fixed 15 and
        ' gets no padding.
        Gross8 += 2
        Gross2 += 2
        Gross1 += 2
        Gross3 += 2
        Gross4 += 2
        Gross5 += 2
        Gross6 += 2
        Gross7 += 2
        Item_Name_Size += 2
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Reopens the same query to start again from the first row, because the first pass left
        ' Recordset2 at EOF.
        DatabaseHandles.Recordset2.Open(str8, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)

        TotalStr2 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' This second pass writes one output line per row, using the widths fixed above.
                Qty = CDbl(NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("v3").Value), 2))

                ' Clears every field for each row, so a NULL prints as blank instead of repeating
                ' the previous row's value.
                ProcessName = ""
                TMPItemName = ""
                TMPDueDate = ""
                par11 = ""
                par12 = ""
                par13 = ""
                par14 = ""
                par15 = ""
                TrackingNo = ""
                ' Prints negative quantities as positive values, replacing the signed value from
                ' above. For example, v3 = -4.5 prints as 4.5, which matches the abs() used in the
                ' total query.
                If DatabaseHandles.Recordset2.Fields("v3").Value < 0 Then Qty = CDbl(NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("v3").Value * -1), 2))
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ProcessName").Value) Then
                    ProcessName = DatabaseHandles.Recordset2.Fields("ProcessName").Value
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("ItemName").Value) Then
                    TMPItemName = DatabaseHandles.Recordset2.Fields("ItemName").Value
                End If

                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDated").Value) Then
                    TMPDueDate = Format(DatabaseHandles.Recordset2.Fields("DueDated").Value, "dd-MM-yyyy")
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par1").Value) Then
                    par11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par1").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par2").Value) Then
                    par12 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par2").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par3").Value) Then
                    par13 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par3").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par4").Value) Then
                    par14 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par4").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("par5").Value) Then
                    par15 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("par5").Value)
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackingNo").Value) Then
                    TrackingNo = DatabaseHandles.Recordset2.Fields("TrackingNo").Value
                End If

                ' Column order is tracking number, process, item, the selected parameters,
                ' quantity right-aligned, then due date centred in 15 characters. The header and
                ' total lines must follow this same order to stay aligned.
                PrintStr5 = PrintStr5 & "{TEXT," & TrackingNo & "," & Item_Name_Size & ",L}"

                PrintStr5 = PrintStr5 & "{TEXT," & ProcessName & "," & Gross2 & ",L}"

                PrintStr5 = PrintStr5 & "{TEXT," & TMPItemName & "," & Gross1 & ",L}"

                ' Option n appends the first n parameter cells. The header and the total line
                ' repeat the same branching, so a change in one of the three must be made in all
                ' of them.
                If Parameter_Drop_Down_To_Text_Option = 1 Then 'TREDING WITH OUT FORMULA

                    PrintStr5 = PrintStr5 & "{TEXT," & par11 & "," & Gross3 & ",L}"
                ElseIf Parameter_Drop_Down_To_Text_Option = 2 Then 'TREDING WITH FORMULA

                    PrintStr5 = PrintStr5 & "{TEXT," & par11 & "," & Gross3 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par12 & "," & Gross4 & ",L}"
                ElseIf Parameter_Drop_Down_To_Text_Option = 3 Then 'PROCESS

                    PrintStr5 = PrintStr5 & "{TEXT," & par11 & "," & Gross3 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par12 & "," & Gross4 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par13 & "," & Gross5 & ",L}"
                ElseIf Parameter_Drop_Down_To_Text_Option = 4 Then 'RECEIVE

                    PrintStr5 = PrintStr5 & "{TEXT," & par11 & "," & Gross3 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par12 & "," & Gross4 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par13 & "," & Gross5 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par14 & "," & Gross6 & ",L}"

                ElseIf Parameter_Drop_Down_To_Text_Option = 5 Then 'SEND

                    PrintStr5 = PrintStr5 & "{TEXT," & par11 & "," & Gross3 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par12 & "," & Gross4 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par13 & "," & Gross5 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par14 & "," & Gross6 & ",L}"
                    PrintStr5 = PrintStr5 & "{TEXT," & par15 & "," & Gross7 & ",L}"

                End If
                PrintStr5 = PrintStr5 & "{TEXT," & Qty & "," & Gross8 & ",R}"

                ' The due date was formatted as dd-MM-yyyy above. It prints blank when the field
                ' is NULL.
                PrintStr5 = PrintStr5 & "{TEXT," & TMPDueDate & ",15,C}"
                PrintStr5 = PrintStr5 & vbCrLf
                DatabaseHandles.Recordset2.MoveNext()
            Loop

        End If
        ' The header uses the caption strings Par1 to Par5, not the per-row names, with the same
        ' widths as the data cells. It comes first in the returned text.
        PrintStrTotal = "{BOLD_ON}"
        PrintStrTotal = PrintStrTotal & "{TEXT,Tracking ID," & Item_Name_Size & ",L}"
        PrintStrTotal = PrintStrTotal & "{TEXT,Process Name," & Gross2 & ",L}"
        PrintStrTotal = PrintStrTotal & "{TEXT,Item Name," & Gross1 & ",L}"

        If Parameter_Drop_Down_To_Text_Option = 1 Then 'TREDING WITH OUT FORMULA

            PrintStrTotal = PrintStrTotal & "{TEXT," & Par1 & "," & Gross3 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 2 Then 'TREDING WITH FORMULA

            PrintStrTotal = PrintStrTotal & "{TEXT," & Par1 & "," & Gross3 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par2 & "," & Gross4 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 3 Then 'PROCESS

            PrintStrTotal = PrintStrTotal & "{TEXT," & Par1 & "," & Gross3 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par2 & "," & Gross4 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par3 & "," & Gross5 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 4 Then 'RECEIVE

            PrintStrTotal = PrintStrTotal & "{TEXT," & Par1 & "," & Gross3 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par2 & "," & Gross4 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par3 & "," & Gross5 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par4 & "," & Gross6 & ",L}"

        ElseIf Parameter_Drop_Down_To_Text_Option = 5 Then 'SEND

            PrintStrTotal = PrintStrTotal & "{TEXT," & Par1 & "," & Gross3 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par2 & "," & Gross4 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par3 & "," & Gross5 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par4 & "," & Gross6 & ",L}"
            PrintStrTotal = PrintStrTotal & "{TEXT," & Par5 & "," & Gross7 & ",L}"
        End If
        PrintStrTotal = PrintStrTotal & "{TEXT,Sub Qty," & Gross8 & ",R}"

        PrintStrTotal = PrintStrTotal & "{TEXT,Due Date,15,C}"

        ' The header ends with a full horizontal rule and a line break. This separates it from the
        ' first data row.
        PrintStrTotal = PrintStrTotal & "{BOLD_OFF}{HORIZ_LINE_FULL} " & vbCrLf

        ' Stays 0 when the voucher has no rows, because SUM then returns NULL and the assignment
        ' below is skipped.
        Dim TMPTotalqty As Double = 0
        ' Sums the absolute v3 values, as the rows print them, across all rows of the voucher.
        str8 = "select sum(abs(v3)) as MT " & " from trackfinishgoods where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(str8, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While DatabaseHandles.Recordset2.EOF = False
                ' The sum query returns a single row. Its value is rounded the same way as the row
                ' quantities.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("MT").Value) Then TMPTotalqty = CDbl(NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields("MT").Value), 2))
                DatabaseHandles.Recordset2.MoveNext()
            Loop

        End If

        ' The total line puts empty cells of the same widths in front, so the total lands under
        ' the quantity column. For example, with option 2 it writes Total, three blank cells, two
        ' blank parameter cells, the total and a blank date cell.
        Termsstr = Termsstr & "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf
        Termsstr = Termsstr & "{TEXT,Total," & Item_Name_Size & ",L}"

        Termsstr = Termsstr & "{TEXT,," & Gross2 & ",L}"

        Termsstr = Termsstr & "{TEXT,," & Gross1 & ",L}"

        If Parameter_Drop_Down_To_Text_Option = 1 Then 'TREDING WITH OUT FORMULA

            Termsstr = Termsstr & "{TEXT,," & Gross3 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 2 Then 'TREDING WITH FORMULA

            Termsstr = Termsstr & "{TEXT,," & Gross3 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross4 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 3 Then 'PROCESS

            Termsstr = Termsstr & "{TEXT,," & Gross3 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross4 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross5 & ",L}"
        ElseIf Parameter_Drop_Down_To_Text_Option = 4 Then 'RECEIVE

            Termsstr = Termsstr & "{TEXT,," & Gross3 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross4 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross5 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross6 & ",L}"

        ElseIf Parameter_Drop_Down_To_Text_Option = 5 Then 'SEND

            Termsstr = Termsstr & "{TEXT,," & Gross3 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross4 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross5 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross6 & ",L}"
            Termsstr = Termsstr & "{TEXT,," & Gross7 & ",L}"
        End If
        Termsstr = Termsstr & "{TEXT," & TMPTotalqty & "," & Gross8 & ",R}"

        Termsstr = Termsstr & "{TEXT,,15,C}"

        Termsstr = Termsstr & "{BOLD_OFF}{HORIZ_LINE_FULL}" & vbCrLf

        ' Joins the header, the data rows and the total line in that order.
        FG_Items_Receivable_With_Process_Parameter_Sub_Qty = PrintStrTotal & "" & PrintStr5 & "" & Termsstr


    End Function

    ''' <summary>
    ''' Returns the Refno of the lowest-srno vchitemref row for this voucher item where method is 2
    ''' and V6 is 2. It returns an empty string when no row matches or Refno is NULL.
    ''' </summary>
    Function Reference_No(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim StrVch As String
        Dim tmpSrno As String = ""
        Dim str As String
        ' TOP 1 together with ORDER BY srno picks the first matching reference when several exist.
        str = "select top 1 Refno from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' This call closes the shared Recordset2, so it must not run while another routine is
        ' still looping over Recordset2.
        DatabaseHandles.Recordset2.Open(str, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        StrVch = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                tmpSrno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Reference_No = tmpSrno

    End Function
End Class
