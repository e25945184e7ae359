' Turns stored bin-transfer and target-location data into text for printing an inventory transfer
' voucher, looked up by voucher code and, for bin lines, by item serial number. The bin methods
' read each MasterBinItem row for one voucher item and return a "{TEXT,...}" block, with one
' "<NewRow>"-ended row per bin so the printed rows line up. The target-location methods follow the
' V1 column of TRAN1 for the voucher to a MASTER1 record and return one plain field from it. Every
' method closes and reopens the shared DatabaseHandles.Recordset2 on Connection2, so calls must
' run one at a time, and a caller still reading that recordset loses its rows.
Imports System
Imports System.Math
Imports System.Drawing
Imports ADODB
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Image
Imports Microsoft.VisualBasic
Partial Public Class PrintFuntions

#Region "Inventory Transfer"

    ''' <summary>
    ''' Lists the MasterBinItem bins for item TMPSRNO of voucher TMPVCHCODE, with each code in
    ''' mastercode2 resolved to its MASTER1 name. Rows follow srno order, so this list lines up row
    ''' for row with the quantity lists from Bin_Main_Qty, Bin_Alt_Qty and Bin_Sub_Qty.
    ''' </summary>
    Function Bin_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' A single space is returned when the query finds no rows, so the caller always gets a
        ' non-empty string.
        Bin_Name = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        ' The correlated subquery turns the bin code into its name. A code with no match in
        ' MASTER1 gives NULL, which the loop prints as a blank row.
        SQL = " select mastercode2,(select name from master1 where code=MasterBinItem.mastercode2) as SourceBin"
        SQL = SQL & " from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        ' Recordset2 is shared by all methods here. If it is still open from an earlier call
        ' (State 1 is adStateOpen), it must be closed before Open can run again.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        ' Rows are only read when RecordCount is positive. Otherwise RSTTMP stays empty and the
        ' single-space default is kept.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Each row adds its text plus "<NewRow>", so row positions are kept even when
                ' values are missing. For example, bins "A", NULL and "C" give
                ' "A<NewRow><NewRow>C<NewRow>".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SourceBin").Value) Then
                    RSTTMP = RSTTMP & DatabaseHandles.Recordset2.Fields("SourceBin").Value & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("SourceBin").Value) Then
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Every row read adds a non-blank "<NewRow>" marker, so this test only fails when no row
        ' was read at all.
        If Len(Trim(RSTTMP)) > 0 Then
            ' The rows are wrapped with the shared CharSize and CharAlign values, as
            ' "{TEXT,A<NewRow>C<NewRow>," followed by CharSize, a comma, CharAlign and "}".
            Bin_Name = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Runs the same source-bin query as Bin_Name and builds the block the same way, one
    ''' "&lt;NewRow&gt;" row per MasterBinItem line of the item.
    ''' </summary>
    Function Bin_Name_Source(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Name_Source = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        SQL = " select mastercode2,(select name from master1 where code=MasterBinItem.mastercode2) as SourceBin"
        SQL = SQL & " from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Rows with a NULL name still add a bare "<NewRow>", so a missing name does not
                ' shift the rows printed beside it.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SourceBin").Value) Then
                    RSTTMP = RSTTMP & DatabaseHandles.Recordset2.Fields("SourceBin").Value & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("SourceBin").Value) Then
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(RSTTMP)) > 0 Then
            Bin_Name_Source = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Lists the target bins of the item, using the TargetBin code of each MasterBinItem row
    ''' instead of mastercode2. The rows keep the same srno order as the source-bin and quantity
    ''' lists.
    ''' </summary>
    Function Bin_Name_Target(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Name_Target = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        ' The name is aliased TargetBin1 because TargetBin is already the selected code column.
        ' The loop reads only the alias.
        SQL = " select TargetBin,(select name from master1 where code=MasterBinItem.TargetBin) as TargetBin1"
        SQL = SQL & " from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A target code with no MASTER1 match comes back NULL and becomes an empty row.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TargetBin1").Value) Then
                    RSTTMP = RSTTMP & DatabaseHandles.Recordset2.Fields("TargetBin1").Value & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TargetBin1").Value) Then
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(RSTTMP)) > 0 Then
            Bin_Name_Target = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function

    ''' <summary>
    ''' Lists the v1 quantity of each MasterBinItem row of the item, formatted by KPMainQtyFormat,
    ''' one "&lt;NewRow&gt;" row per bin.
    ''' </summary>
    Function Bin_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Main_Qty = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        ' Uses the same filter and srno order as the bin-name queries, so quantity row n belongs
        ' to bin row n.
        SQL = " select v1 from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v1").Value) Then
                    ' Negative stored quantities are printed as their size only. For example,
                    ' -12.5 is passed to KPMainQtyFormat as 12.5, so both directions of a transfer
                    ' show a positive figure.
                    If DatabaseHandles.Recordset2.Fields("v1").Value < 0 Then
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v1").Value * -1) & "<NewRow>"
                    Else
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v1").Value) & "<NewRow>"
                    End If
                Else
                    ' A NULL quantity keeps its row as an empty entry instead of being dropped.
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(RSTTMP)) > 0 Then
            Bin_Main_Qty = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Same as Bin_Main_Qty but for the v2 column, also formatted through KPMainQtyFormat.
    ''' </summary>
    Function Bin_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Alt_Qty = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        SQL = " select v2 from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v2").Value) Then
                    ' A negative v2 is negated before formatting, so -3 prints as the formatted
                    ' value of 3.
                    If DatabaseHandles.Recordset2.Fields("v2").Value < 0 Then
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v2").Value * -1) & "<NewRow>"
                    Else
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v2").Value) & "<NewRow>"
                    End If
                Else
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(RSTTMP)) > 0 Then
            Bin_Alt_Qty = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Same as Bin_Main_Qty but for the V3 column. The query selects "V3" and the loop reads "v3",
    ''' both naming the same field.
    ''' </summary>
    Function Bin_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bin_Sub_Qty = " "
        Dim QrySource As String = ""
        Dim RSTTMP As String
        Dim SQL As String
        SQL = " select V3 from MasterBinItem  where MCSrNo =" & TMPSRNO & " and vchcode=" & TMPVCHCODE & " order by srno"

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("v3").Value) Then
                    ' A negative v3 is negated before formatting, just as in the other quantity
                    ' lists.
                    If DatabaseHandles.Recordset2.Fields("v3").Value < 0 Then
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v3").Value * -1) & "<NewRow>"
                    Else
                        RSTTMP = RSTTMP & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("v3").Value) & "<NewRow>"
                    End If
                Else
                    RSTTMP = RSTTMP & "<NewRow>"
                End If
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(RSTTMP)) > 0 Then
            Bin_Sub_Qty = "{TEXT," & RSTTMP & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function

    ''' <summary>
    ''' Returns the MASTER1 name of the target location, found through the V1 column of the TRAN1
    ''' rows for the voucher. TMPSRNO is accepted but does not appear in the query.
    ''' </summary>
    Function Target_Location_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The default here is a single space, while the other target-location methods default to
        ' an empty string.
        Target_Location_Name = " "
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' The IN subquery takes every V1 value of the voucher's TRAN1 rows. Only the first MASTER1
        ' row returned is used below.
        SQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        ' Only the current first row is read. Further matches are ignored, and with no match or a
        ' NULL value the default stays.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the ALIAS field of the same target MASTER1 record that Target_Location_Name reads.
    ''' With no match or a NULL value it returns an empty string.
    ''' </summary>
    Function Target_Location_Alias(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Alias = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        SQL = "SELECT ALIAS FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Alias = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the PrintName field of the target MASTER1 record, or an empty string when nothing is
    ''' found or the field is NULL.
    ''' </summary>
    Function Target_Location_Print_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Print_Name = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        SQL = "SELECT PrintName FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Print_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the name of the group that the target location belongs to, found in two steps inside
    ''' MASTER1.
    ''' </summary>
    Function Target_Location_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Group = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' The innermost query finds the target code through TRAN1.V1, the middle one reads that
        ' record's ParentGrp, and the outer one gives the parent's NAME.
        SQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (SELECT ParentGrp FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Group = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Follows the target location's own V1 column to another MASTER1 record and returns that
    ''' record's name.
    ''' </summary>
    Function Target_Location_Stock_Account(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Stock_Account = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Two V1 columns are used in turn: TRAN1.V1 gives the target code, and that target's
        ' MASTER1.V1 gives the code whose name is returned.
        SQL = "select name from master1 where code in (SELECT V1 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ")) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Stock_Account = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Target_Location_Add1 to Add4 share one pattern and read the columns t1, t2, t3 and t4 of the
    ''' target MASTER1 record, each falling back to an empty string.
    ''' </summary>
    Function Target_Location_Add1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Add1 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t1 of the target record. Only the first matching row is read.
        SQL = "SELECT t1 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Add1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Add2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Add2 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t2 of the target record, read the same way as t1.
        SQL = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Add2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Add3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Add3 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t3 of the target record.
        SQL = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Add3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Add4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Add4 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t4 of the target record.
        SQL = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Add4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns one of the target record's columns T51 to T70, chosen by TMPSRNO, or all twenty
    ''' joined together when TMPSRNO is outside 1..20.
    ''' </summary>
    Function Target_Location_Optional_Field(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' T51 is the starting value, but it is only used when TMPSRNO is in range, where it is
        ' overwritten anyway.
        Dim FLD As String = "T51"
        ' The column number is 50 plus TMPSRNO. For example, TMPSRNO 3 gives "T53", and TMPSRNO 20
        ' gives "T70".
        If TMPSRNO > 0 And TMPSRNO <= 20 Then FLD = "T" & (50 + TMPSRNO)
        Target_Location_Optional_Field = ""
        ' The same 1..20 test picks between the single-column query and the joined query. Zero,
        ' negative or larger values all take the joined form.
        If TMPSRNO > 0 And TMPSRNO <= 20 Then
            SQL = "SELECT " & FLD & " FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        Else
            ' The twenty columns are joined in order with " ; " using the SQL & string operator
            ' and read back as field 0. For example, T51 "X" and T52 "Y" start the text as "X ; Y
            ' ; ...".
            SQL = "SELECT T51 & ' ; ' & T52 & ' ; ' & T53& ' ; ' & T54& ' ; ' & T55& ' ; ' & T56& ' ; ' & T57& ' ; ' & T58& ' ; ' & T59& ' ; ' & T60& ' ; ' & T61& ' ; ' & T62& ' ; ' & T63& ' ; ' & T64& ' ; ' & T65& ' ; ' & T66& ' ; ' & T67& ' ; ' & T68& ' ; ' & T69& ' ; ' & T70  FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' With no matching record, or a NULL result, the function returns an empty string.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Target_Location_Optional_Field1 to Field5 each read one fixed column, t51 to t55, of the
    ''' target record. TMPSRNO does not change the column.
    ''' </summary>
    Function Target_Location_Optional_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Optional_Field1 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t51, the same value Target_Location_Optional_Field returns for TMPSRNO 1.
        SQL = "SELECT t51 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Optional_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Optional_Field2 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t52, the same value Target_Location_Optional_Field returns for TMPSRNO 2.
        SQL = "SELECT t52 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Optional_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Optional_Field3 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t53, the same value Target_Location_Optional_Field returns for TMPSRNO 3.
        SQL = "SELECT t53 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Optional_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Optional_Field4 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t54, the same value Target_Location_Optional_Field returns for TMPSRNO 4.
        SQL = "SELECT t54 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    Function Target_Location_Optional_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Target_Location_Optional_Field5 = ""
        Dim QrySource As String
        Dim RSTTMP As String
        Dim SQL As String
        ' Column t55, the same value Target_Location_Optional_Field returns for TMPSRNO 5. Like
        ' the others, it is an empty string when no record or a NULL is found.
        SQL = "SELECT t55 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        RSTTMP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Target_Location_Optional_Field5 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

#End Region


End Class
