' Looks up per-charge settings for one voucher, identified by VCHCODE, in the TRAN2 rows with
' TRANTYPE=2, and turns them into printable strings. The basis code in V13 becomes a short label,
' V7 becomes a formatted rate, and NARRATION1 is returned as text. The numbered Bill_SundryN
' functions each hard-code the SRNO of one charge row, while the BS_ functions take the SRNO from
' their argument. Every function reuses CacheRecordset on CacheConnection: it closes the recordset
' if open, reopens it with its own query and reads the first column of the first row, so an
' earlier result held there is gone after any call. A missing row or a null column leaves the
' result as the empty string set on entry.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing


Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the printed basis label of the charge row with SRNO=2 in the voucher given by
    ''' TMPVCHCODE, taken from its V13 code. Bill_Sundry3_Basis through Bill_Sundry10_Basis repeat
    ''' the same steps for SRNO 3 to 10.
    ''' </summary>
    Function Bill_Sundry2_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' This stays the result when the query finds no row or V13 is null, and it is also the
        ' label for code 0.
        Bill_Sundry2_Basis = ""

        Dim TMPs As String
        ' VCHCODE is spliced into the text as a number, and SRNO is fixed at 2, so this function
        ' reads the second charge row.
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ""
        ' CacheRecordset is shared by every lookup here. State 1 is ADO's open state, and opening
        ' a recordset that is still open raises an error, so the previous query's rows are closed
        ' and discarded first.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' Only the first column of the first row is read afterwards, even if several rows match.
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' In a one-line If, the Else belongs to the nearest If, so the row-count and null tests
        ' have no Else and keep the empty default. The Else chain maps V13 as follows: 0 to empty,
        ' 1 to PMU, 2 to PAU, 3 to %, 5 to PSU, and any other code to a single space. For example,
        ' V13=4 prints one space, which differs from the empty string returned for 0.
        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry2_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry2_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry2_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry2_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry2_Basis = "PSU" Else Bill_Sundry2_Basis = " "
    End Function

    ''' <summary>
    ''' Same lookup and label mapping as Bill_Sundry2_Basis, for the charge row with SRNO=3.
    ''' </summary>
    Function Bill_Sundry3_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry3_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry3_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry3_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry3_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry3_Basis = "PSU" Else Bill_Sundry3_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for the charge row with SRNO=4, mapped as in Bill_Sundry2_Basis.
    ''' </summary>
    Function Bill_Sundry4_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry4_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry4_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry4_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry4_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry4_Basis = "PSU" Else Bill_Sundry4_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for the charge row with SRNO=5; a code of 5 here prints PSU, as for every other
    ''' row.
    ''' </summary>
    Function Bill_Sundry5_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry5_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry5_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry5_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry5_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry5_Basis = "PSU" Else Bill_Sundry5_Basis = " "
    End Function

    ''' <summary>
    ''' Basis label for the charge row with SRNO=6, mapped as in Bill_Sundry2_Basis.
    ''' </summary>
    Function Bill_Sundry6_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry6_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry6_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry6_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry6_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry6_Basis = "PSU" Else Bill_Sundry6_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for the charge row with SRNO=7, mapped as in Bill_Sundry2_Basis.
    ''' </summary>
    Function Bill_Sundry7_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry7_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry7_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry7_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry7_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry7_Basis = "PSU" Else Bill_Sundry7_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for the charge row with SRNO=8, mapped as in Bill_Sundry2_Basis.
    ''' </summary>
    Function Bill_Sundry8_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry8_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry8_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry8_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry8_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry8_Basis = "PSU" Else Bill_Sundry8_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for the charge row with SRNO=9, mapped as in Bill_Sundry2_Basis.
    ''' </summary>
    Function Bill_Sundry9_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry9_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry9_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry9_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry9_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry9_Basis = "PSU" Else Bill_Sundry9_Basis = " "
    End Function
    ''' <summary>
    ''' Basis label for SRNO=10, the highest row covered by the numbered basis functions.
    ''' </summary>
    Function Bill_Sundry10_Basis(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry10_Basis = ""

        Dim TMPs As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=10 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = "" : If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value = 0 Then Bill_Sundry10_Basis = "" Else If CacheRecordset.Fields(0).Value = 1 Then Bill_Sundry10_Basis = "PMU" Else If CacheRecordset.Fields(0).Value = 2 Then Bill_Sundry10_Basis = "PAU" Else If CacheRecordset.Fields(0).Value = 3 Then Bill_Sundry10_Basis = "%" Else If CacheRecordset.Fields(0).Value = 5 Then Bill_Sundry10_Basis = "PSU" Else Bill_Sundry10_Basis = " "
    End Function
    ''' <summary>
    ''' Returns the NARRATION1 text of the charge row whose SRNO is given by TMPSRNO. It returns an
    ''' empty string when no row matches or the column is null.
    ''' </summary>
    Function BS_Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Narration = ""


        Dim TMPs, TMPs1 As String
        TMPs = "SELECT NARRATION1 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs1 = ""
        ' Fields(0) is read without moving the cursor, so when several rows match only the first
        ' one's text is returned.
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then BS_Narration = CacheRecordset.Fields(0).Value

    End Function

    ''' <summary>
    ''' Returns the amount a charge is calculated on. When the charge's V13 basis code is positive,
    ''' the text comes from BS_SubTotal for the same voucher and SRNO; otherwise it is the fixed
    ''' text 0.0.
    ''' </summary>
    Function BS_CalculatedOn(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_CalculatedOn = ""
        Dim TMPs, TMPs1 As String
        TMPs = "SELECT V13 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs1 = ""
        ' The Else pairs with the innermost If, so a zero or negative code gives 0.0, while a
        ' missing row or null code keeps the empty default. For example, V13=3 returns
        ' BS_SubTotal(TMPVCHCODE, TMPSRNO) and V13=0 returns 0.0. V13 is tested before BS_SubTotal
        ' runs, so the test does not depend on what that call leaves in CacheRecordset.
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value > 0 Then BS_CalculatedOn = BS_SubTotal(TMPVCHCODE, TMPSRNO) Else BS_CalculatedOn = "0.0"
    End Function

    ''' <summary>
    ''' Returns the rate V7 of the charge picked by TMPSRNO, passed through NumberToWords.ConvD
    ''' with 2.
    ''' </summary>
    Function BS_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        BS_Percentage = ""

        Dim TMPs, TMPs1 As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=" & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs1 = ""

        ' Only a positive V7 is formatted. Zero, negative, null and a missing row all return the
        ' empty string, so a zero rate prints blank.
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value > 0 Then BS_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)

    End Function
    ''' <summary>
    ''' Returns the V7 rate of the charge row with SRNO=1, passed to NumberToWords.ConvD with 2.
    ''' Like BS_Percentage, it yields an empty string unless V7 is positive.
    ''' </summary>
    Function Bill_Sundry1_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry1_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value > 0 Then Bill_Sundry1_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Returns the V7 rate of the charge row with SRNO=2, passed to NumberToWords.ConvD with 2. The
    ''' functions for SRNO 2 to 8 format any non-null value, including zero and negative ones.
    ''' </summary>
    Function Bill_Sundry2_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry2_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        ' With no positive test here, a V7 of 0 is handed to ConvD rather than giving the empty
        ' string that SRNO 1 and 9 give. Only a missing row or a null V7 leaves this result empty.
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry2_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=3, with the same handling of zero as SRNO=2.
    ''' </summary>
    Function Bill_Sundry3_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry3_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry3_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=4, with the same handling of zero as SRNO=2.
    ''' </summary>
    Function Bill_Sundry4_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry4_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry4_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=5, with the same handling of zero as SRNO=2.
    ''' </summary>
    Function Bill_Sundry5_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry5_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry5_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=6, with the same handling of zero as SRNO=2.
    ''' </summary>
    Function Bill_Sundry6_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry6_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=6 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry6_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=7, with the same handling of zero as SRNO=2.
    ''' </summary>
    Function Bill_Sundry7_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry7_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=7 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry7_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=8, the last numbered row that passes a zero rate to ConvD.
    ''' </summary>
    Function Bill_Sundry8_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry8_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=8 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Bill_Sundry8_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function
    ''' <summary>
    ''' Formatted V7 rate for SRNO=9. The positive test returns here, so a zero or negative rate
    ''' gives an empty string, as for SRNO 1.
    ''' </summary>
    Function Bill_Sundry9_Percentage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Bill_Sundry9_Percentage = ""

        Dim TMPs As String
        TMPs = "SELECT V7 FROM TRAN2 WHERE TRANTYPE=2 AND SRNO=9 AND VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPs, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        TMPs = ""
        ' For example, V7=0 skips ConvD and returns the empty default, whereas the SRNO=8 function
        ' would format it.
        If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then If CacheRecordset.Fields(0).Value > 0 Then Bill_Sundry9_Percentage = NumberToWords.ConvD(CacheRecordset.Fields(0).Value, 2)
    End Function

End Class
