' Builds fixed-width text pieces for voucher printouts: a heading and a matching detail row for a
' bill-by-bill reference, plus single-value lookups of a distance field and note fields. The
' distance and note lookups read either the voucher's party or the account on one voucher line.
' Every function runs its queries through the shared DatabaseHandles.Recordset2 on Connection2,
' closing it first if open and leaving it open on its last query. Calls must therefore run one at
' a time, and any rows a caller held in that recordset are gone afterwards. The heading and row
' functions derive the same six show/hide flags from the voucher type and use the same column
' widths, so their output lines up. Each lookup returns an empty string when no row or a null
' value comes back.
Imports ADODB

Partial Public Class PrintFuntions
#Region "Bill-By-Bill Reference Print Designing Column Use For Particulars Naration Wise"

    ''' <summary>
    ''' Finds the voucher type, loads six print flags for it, then appends one padded caption per
    ''' enabled flag in a fixed order. With all six on, the heading is 20+11+20+2+15+11+25 = 104
    ''' characters wide, the same widths Bill_By_Bill_ReferanceNo_Continuous uses for each row.
    ''' </summary>
    Public Function Bill_By_Bill_ReferanceNo_ContinuousHeader(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim Str As String
        Dim BSett As Long
        Dim T1 As Boolean, T2 As Boolean, T3 As Boolean, T4 As Boolean, T5 As Boolean, T6 As Boolean

        'Check Voucher Type
        Str = "select vchtype from tran1 where vchcode=" & TMPVCHCODE & " "
        ' ADO will not open a recordset that is already open, and this one is shared by every
        ' function here, so it is closed first whenever an earlier call left it open.
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TVCHTYPE As Integer
        TVCHTYPE = 0
        ' A voucher code with no TRAN1 row leaves the type at 0, which matches none of the type
        ' checks below.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then TVCHTYPE = DatabaseHandles.Recordset2.Fields(0).Value
        BSett = 0
        'GET SETTING OF STANDARD PRINT CODE WISE
        If TVCHTYPE = 14 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1355,1326)"
        If TVCHTYPE = 19 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1360,1331)"
        If TVCHTYPE = 16 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1357,1328)"
        If TVCHTYPE = 15 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1356,1327)"
        If TVCHTYPE = 17 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1358,1329)"
        If TVCHTYPE = 18 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1359,1330)"
        If BSett <> 0 Then Str = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (" & BSett & ")"

        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Str, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With no settings row, all six flags stay False and the heading is an empty string; so too
        ' on a voucher type with no settings code (a sale, a purchase), whose one-column type query
        ' stays open.
        If DatabaseHandles.Recordset2.RecordCount > 0 And DatabaseHandles.Recordset2.Fields.Count = 6 Then
            ' The columns map out of order: B60 is Ref No, B61 Ref Date, B62 Amount, B63 Ref
            ' Group, B64 Due Date and B65 Narration. The T numbers do not follow the column order,
            ' so keep this mapping identical in both functions.
            T5 = DatabaseHandles.Recordset2.Fields(0).Value
            T1 = DatabaseHandles.Recordset2.Fields(1).Value
            T2 = DatabaseHandles.Recordset2.Fields(2).Value
            T4 = DatabaseHandles.Recordset2.Fields(3).Value
            T3 = DatabaseHandles.Recordset2.Fields(4).Value
            T6 = DatabaseHandles.Recordset2.Fields(5).Value
        End If

        ' Captions are appended only in this order and are padded to the widths the row function
        ' uses, so a row printed with the same flags falls under its heading.
        Bill_By_Bill_ReferanceNo_ContinuousHeader = ""
        If T5 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = "Ref No.".PadRight(20, " ")
        If T1 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader + "Ref Date".PadRight(11, " ")
        ' The Amount caption is right-aligned like the amounts in the rows and is followed by a
        ' two-space gap, which the row function adds too.
        If T2 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader + "Amount".PadLeft(20, " ")
        If T2 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader + "".PadRight(2, " ")
        If T4 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader + "Ref Group".PadRight(15, " ")
        If T3 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader + "Due Date".PadRight(11, " ")
        If T6 Then Bill_By_Bill_ReferanceNo_ContinuousHeader = Bill_By_Bill_ReferanceNo_ContinuousHeader & "Narration".PadRight(25, " ")

    End Function

    ''' <summary>
    ''' Produces one detail row for the reference entry of voucher TMPVCHCODE, line TMPSRNO and item
    ''' TMPSR1 (default 1). It repeats the heading's type and flag lookup, reads the matching
    ''' masteropening row, and appends only the enabled columns in the heading's order and widths.
    ''' </summary>
    Public Function Bill_By_Bill_ReferanceNo_Continuous(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Bill_By_Bill_ReferanceNo_Continuous = ""
        Dim TMPSTR As String
        Dim BSett As Long
        Dim T1 As Boolean, T2 As Boolean, T3 As Boolean, T4 As Boolean, T5 As Boolean, T6 As Boolean

        '12/JAN/2009 CHECK VCHTYPE
        'CHECK VOUCHER TYPE
        TMPSTR = "select vchtype from tran1 where vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TVCHTYPE As Integer
        TVCHTYPE = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then TVCHTYPE = DatabaseHandles.Recordset2.Fields(0).Value

        BSett = 0
        '.GET SETTING OF STANDARD PRINT CODE WISE
        If TVCHTYPE = 14 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1355,1326)"
        If TVCHTYPE = 19 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1360,1331)"
        If TVCHTYPE = 16 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1357,1328)"
        If TVCHTYPE = 15 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1356,1327)"
        If TVCHTYPE = 17 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1358,1329)"
        If TVCHTYPE = 18 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (1359,1330)"
        If BSett <> 0 Then TMPSTR = "SELECT B60,B61,B62,B63,B64,B65 FROM StandardPrintSetting where [Type] = 1 and  Code in (" & BSett & ")"

        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With no settings row, all six flags stay False, so the row comes back empty even when a
        ' reference exists.
        If DatabaseHandles.Recordset2.RecordCount > 0 And DatabaseHandles.Recordset2.Fields.Count = 6 Then
            T5 = DatabaseHandles.Recordset2.Fields(0).Value
            T1 = DatabaseHandles.Recordset2.Fields(1).Value
            T2 = DatabaseHandles.Recordset2.Fields(2).Value
            T4 = DatabaseHandles.Recordset2.Fields(3).Value
            T3 = DatabaseHandles.Recordset2.Fields(4).Value
            T6 = DatabaseHandles.Recordset2.Fields(5).Value
        End If
        ' Field positions used below are 0 refno, 1 dated, 2 debitamt, 3 creditamount, 4 dc, 5 the
        ' reference group's MASTER1 name, 6 DueDate and 7 Narration. When several rows match, only
        ' the first is printed.
        TMPSTR = "SELECT refno,dated,debitamt,creditamount,dc,(select name from master1 where code=masteropening.refgrp),DueDate,Narration FROM masteropening WHERE VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & " and itemsrno=" & TMPSR1 & " "
        Dim aramt As String = ""
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        ' Reopening replaces the settings rows; the flags survive because they were already copied
        ' into locals.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null reference number prints nothing at all: the result stays an empty string
            ' whatever the flags say.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' PadRight only pads and never truncates. A reference longer than 20 characters
                ' therefore pushes every later column right, out of line with the heading.
                If T5 = True Then Bill_By_Bill_ReferanceNo_Continuous = DatabaseHandles.Recordset2.Fields(0).Value.ToString.PadRight(20, " ")
                If T1 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & Format(DatabaseHandles.Recordset2.Fields(1).Value, "dd-MM-yyyy").ToString.PadRight(11, " ")
                ' A dc of 2 picks the credit amount with " Cr"; any other dc value picks the debit
                ' amount with " Dr". Example: dc 2 and creditamount 1500 give FormatAmount(1500,
                ' 2) followed by " Cr", right-aligned in 20 characters.
                If DatabaseHandles.Recordset2.Fields(4).Value = 2 Then
                    aramt = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(3).Value), 2) & " Cr"
                    If T2 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & aramt.ToString.PadLeft(20, " ")
                Else
                    ' The sign text is computed even when the Amount column is off; only the
                    ' append depends on T2.
                    aramt = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(2).Value), 2) & " Dr"
                    If T2 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & aramt.ToString.PadLeft(20, " ")
                End If
                ' Clearing aramt makes the next step add exactly two spaces, the same gap the
                ' heading puts after its Amount caption.
                aramt = ""
                '11/may/2009
                If T2 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & aramt.ToString.PadRight(2, " ")
                ' A reference group with no MASTER1 match comes back null, and a null's ToString
                ' is empty, so the column becomes 15 spaces.
                If T4 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & DatabaseHandles.Recordset2.Fields(5).Value.ToString.PadRight(15, " ")
                ' Dates print as day-month-year with dashes: 10 characters plus one space of
                ' padding, matching the 11-character Due Date and Ref Date captions.
                If T3 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & Format(DatabaseHandles.Recordset2.Fields(6).Value, "dd-MM-yyyy").ToString.PadRight(11, " ")
                ' The narration is padded to 25 characters but not cut, so a longer narration
                ' simply extends the line.
                If T6 = True Then Bill_By_Bill_ReferanceNo_Continuous = Bill_By_Bill_ReferanceNo_Continuous & DatabaseHandles.Recordset2.Fields(7).Value.ToString.PadRight(25, " ")
            End If
        End If
    End Function
#End Region

#Region "Party Account - A/C Distance 20/AUG/2009"
    'Function To Get Party DISTANCE  20/AUG/2009
    Public Function Party_Distance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Returns the T72 value of the MASTER1 record named by the voucher's TRAN1.V1. It returns
        ' an empty string when the voucher or record is missing or the value is null.
        Party_Distance = ""
        Dim TMPSTR As String = ""
        'GETTING CODE OF MASTER 1
        TMPSTR = "SELECT T72 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Distance = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The field value is converted to String when it is assigned to the function
                ' result.
                Party_Distance = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    'Function To Get Account Disatance 20/AUG/2009
    Public Function Account_Distance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' Same T72 lookup, but for the account on one voucher line: the TRAN2 row with trantype 0
        ' and srno TMPSRNO. If several records match, the first one returned is used.
        Account_Distance = ""
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        'GETTING CODE OF ACCOUNT
        TMPSTR = "SELECT T72 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' Empty string stays the result when the line, its account or the T72 value is
                ' missing.
                Account_Distance = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
#End Region

#Region "Narration Function During printing Party And Account 23/JUN/2009"
    ''' <summary>
    ''' Reads one of ten note columns, T40 to T49, of the party record, chosen by TMPDESCNO. The
    ''' column name is built by appending the number to "T4", so 0 gives T40 and 7 gives T47.
    ''' </summary>
    Public Function Party_Note(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Party_Note = ""
        ' Only 0 to 9 reach the query, since 10 would form T410. Values outside that range return
        ' an empty string without touching the database.
        If TMPDESCNO > 9 Then
            Party_Note = ""
        ElseIf TMPDESCNO >= 0 Then
            Party_Note = ""
            TMPSTR = "SELECT T4" & TMPDESCNO & " FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPSTR1 = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    ' A null note, or a voucher whose party has no MASTER1 record, leaves the
                    ' empty string.
                    Party_Note = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same 0-to-9 column choice as Party_Note, applied to the MASTER1 record of the voucher line's
    ''' trantype 0 TRAN2 row. TMPSRNO selects that line.
    ''' </summary>
    Public Function Account_Note(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Account_Note = ""
        If TMPDESCNO > 9 Then
            Account_Note = ""
        ElseIf TMPDESCNO >= 0 Then
            Account_Note = ""
            ' TMPDESCNO is concatenated into the column name, so the range check above is what
            ' keeps the name within T40 to T49.
            TMPSTR = "SELECT T4" & TMPDESCNO & " FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE srno=" & TMPSRNO & " and trantype=0 and VCHCODE=" & TMPVCHCODE & ") "
            If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPSTR1 = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    Account_Note = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Fixed-column form of Party_Note. Party_NoteN reads column T4 followed by N-1, so it returns
    ''' the same value as Party_Note with TMPDESCNO N-1; this one reads T40.
    ''' </summary>
    Public Function Party_Note1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note1 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T40 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        ' As in every lookup here, the shared recordset is left open on this query after return.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T41, the value Party_Note returns for TMPDESCNO 1.
    ''' </summary>
    Public Function Party_Note2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note2 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T41 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note2 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T42, the value Party_Note returns for TMPDESCNO 2.
    ''' </summary>
    Public Function Party_Note3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note3 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T42 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "

        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note3 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T43, the value Party_Note returns for TMPDESCNO 3.
    ''' </summary>
    Public Function Party_Note4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note4 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T43 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note4 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T44, the value Party_Note returns for TMPDESCNO 4.
    ''' </summary>
    Public Function Party_Note5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note5 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T44 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note5 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T45, the value Party_Note returns for TMPDESCNO 5.
    ''' </summary>
    Public Function Party_Note6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note6 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T45 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note6 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T46, the value Party_Note returns for TMPDESCNO 6.
    ''' </summary>
    Public Function Party_Note7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note7 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T46 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note7 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T47, the value Party_Note returns for TMPDESCNO 7.
    ''' </summary>
    Public Function Party_Note8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note8 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T47 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note8 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note8 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T48, the value Party_Note returns for TMPDESCNO 8.
    ''' </summary>
    Public Function Party_Note9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note9 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T48 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note9 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note9 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T49, the last of the ten note columns and the value Party_Note returns for TMPDESCNO
    ''' 9.
    ''' </summary>
    Public Function Party_Note10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Party_Note10 = ""
        Dim TMPSTR As String = ""

        TMPSTR = "SELECT T49 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Note10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Party_Note10 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Account counterpart of Party_Note1: reads T40 through the voucher line's trantype 0 TRAN2
    ''' row, matching Account_Note with TMPDESCNO 0. Account_Note1 to Account_Note4 cover T40 to T43
    ''' only.
    ''' </summary>
    Public Function Account_Note1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Account_Note1 = ""

        ' Unlike the party lookups, this one depends on TMPSRNO, so each voucher line can give a
        ' different note.
        TMPSTR = "SELECT T40 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "
        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Account_Note1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T41 for the line's account, the value Account_Note returns for TMPDESCNO 1.
    ''' </summary>
    Public Function Account_Note2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Account_Note2 = ""

        TMPSTR = "SELECT T41 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Account_Note2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T42 for the line's account, the value Account_Note returns for TMPDESCNO 2.
    ''' </summary>
    Public Function Account_Note3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Account_Note3 = ""

        TMPSTR = "SELECT T42 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Account_Note3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads T43 for the line's account, the value Account_Note returns for TMPDESCNO 3.
    ''' </summary>
    Public Function Account_Note4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSTR1 As String = ""
        Dim TMPSTR As String = ""
        Account_Note4 = ""

        TMPSTR = "SELECT T43 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and  VCHCODE=" & TMPVCHCODE & ") "


        If DatabaseHandles.Recordset2.State = ConnectionState.Open Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSTR1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' An empty string remains the result when the line has no trantype 0 row or the
                ' note is null.
                Account_Note4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
#End Region

End Class
