' Builds the text shown in printed voucher and invoice fields. Each function takes a voucher code,
' queries tran1, MASTER1, masteropening, VCHTRANSPORT or MastervchApproval, and reads one column
' of the first returned row. All functions share CacheRecordset over CacheConnection: each closes
' it if open, opens its own query and leaves it open. Calls must therefore run one after another,
' and a caller must not rely on an earlier result still being in the recordset. Each function
' starts from an empty string, so a missing row or a null column yields "". The credit-day
' functions are the exception and yield "0" when no row is found. SequenceNumber and LongValueB
' are read but not set here; they decide which MASTER1 column and row supply heading and copy
' text.
Imports GALRAZO
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns the copy caption for a print. For a Nepal company printing vchtype 9, the caption
    ''' comes from the DocPrintNo counter. In every other case it is a text column of the MASTER1
    ''' row LongValueB, picked by SequenceNumber.
    ''' </summary>
    Function Invoice_Copy_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Invoice_Copy_Type = ""
        Dim RSSQL As String
        If Company_Country(TMPVCHCODE, TMPSRNO) = "Nepal" Then
            Dim [cint] As Int32
            Dim vchtype As Long
            RSSQL = "SELECT VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
            ' ADO raises an error when Open is called on a recordset that is still open (State 1).
            ' The previous function's recordset is therefore closed first.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            ' A keyset cursor makes RecordCount report the real row count. The checks below rely
            ' on that, because a forward-only cursor reports -1.
            CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                ' With no row or a null VCHTYPE, vchtype stays 0 and the code takes the MASTER1
                ' column branch.
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then vchtype = CacheRecordset.Fields(0).Value
            End If
            If vchtype = 9 Then
                [cint] = 0
                RSSQL = "SELECT DocPrintNo FROM tran1 WHERE vchcode = " & TMPVCHCODE & ""
                If CacheRecordset.State = 1 Then CacheRecordset.Close()
                CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If CacheRecordset.RecordCount > 0 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        ' Val reads the leading number of the field, so a non-numeric DocPrintNo
                        ' becomes 0 and no caption is produced.
                        [cint] = Val(CacheRecordset.Fields(0).Value)
                    End If
                End If
                ' The first print gets no caption; later prints are numbered from 1. For example,
                ' DocPrintNo 3 gives "Copy of Original 2", while 0 or 1 leaves "".
                If [cint] > 1 Then Invoice_Copy_Type = "Copy of Original " & [cint] - 1
            Else
                Dim ABC As String
                ' SequenceNumber picks one of five columns: 1 to 4 map to T1 to T4, and 5 or more
                ' maps to T5. Zero or a negative number matches no branch and keeps the T1
                ' default.
                ABC = "T1"
                If SequenceNumber = 1 Then
                    ABC = "T1"
                ElseIf SequenceNumber = 2 Then
                    ABC = "T2"
                ElseIf SequenceNumber = 3 Then
                    ABC = "T3"
                ElseIf SequenceNumber = 4 Then
                    ABC = "T4"
                ElseIf SequenceNumber >= 5 Then
                    ABC = "T5"
                End If
                ' The column name is built only from the fixed T1 to T5 choices above. The row is
                ' MASTER1 CODE equal to LongValueB; no row or a null value leaves "".
                RSSQL = "SELECT " & ABC & " FROM MASTER1 WHERE CODE = " & LongValueB & ""
                If CacheRecordset.State = 1 Then CacheRecordset.Close()
                CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If CacheRecordset.RecordCount > 0 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        Invoice_Copy_Type = CacheRecordset.Fields(0).Value
                    End If
                End If
            End If
        Else
            Dim ABC As String
            ABC = "T1"
            ' The same SequenceNumber-to-column mapping as the Nepal non-9 branch, used for every
            ' other country.
            If SequenceNumber = 1 Then
                ABC = "T1"
            ElseIf SequenceNumber = 2 Then
                ABC = "T2"
            ElseIf SequenceNumber = 3 Then
                ABC = "T3"
            ElseIf SequenceNumber = 4 Then
                ABC = "T4"
            ElseIf SequenceNumber >= 5 Then
                ABC = "T5"
            End If
            RSSQL = "SELECT " & ABC & " FROM MASTER1 WHERE CODE = " & LongValueB & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Invoice_Copy_Type = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the heading for a print. A Nepal company with vchtype 9 and IRD_Normal 1 gets a
    ''' fixed "Tax Invoice" or "Invoice". Everything else reads a MASTER1 column chosen by the
    ''' DocPrintNo print count.
    ''' </summary>
    Function Invoice_Heading_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Invoice_Heading_Type = ""
        Dim RSSQL As String
        If Company_Country(TMPVCHCODE, TMPSRNO) = "Nepal" Then
            Dim vchtype As Long
            RSSQL = "SELECT VCHTYPE FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then vchtype = CacheRecordset.Fields(0).Value
            End If
            ' Both conditions must hold. With IRD_Normal set to anything other than 1, a vchtype 9
            ' voucher is handled by the column lookup below.
            If vchtype = 9 And DefaultInfoSettings.IRD_Normal = 1 Then
                Dim [cint] As Int32
                [cint] = 0
                RSSQL = "SELECT DocPrintNo FROM tran1 WHERE vchcode = " & TMPVCHCODE & ""
                If CacheRecordset.State = 1 Then CacheRecordset.Close()
                CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If CacheRecordset.RecordCount > 0 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        [cint] = Val(CacheRecordset.Fields(0).Value)
                    End If
                End If
                ' After subtracting 1, the counter is 0 only when DocPrintNo is exactly 1. A
                ' missing or zero DocPrintNo gives -1 and falls to the "Invoice" case.
                [cint] = [cint] - 1
                If [cint] = 0 Then
                    ' The colon puts the assignment and Exit Function in the same single-line If,
                    ' so both run only when the test holds. A SequenceNumber of 0 or less matches
                    ' neither line and returns "".
                    If SequenceNumber = 1 Then Invoice_Heading_Type = "Tax Invoice" : Exit Function
                    If SequenceNumber > 1 Then Invoice_Heading_Type = "Invoice" : Exit Function
                Else
                    ' Any print count other than 1, including a missing one, is headed "Invoice"
                    ' whatever SequenceNumber is.
                    Invoice_Heading_Type = "Invoice" : Exit Function
                End If
            Else
                Dim ABC As String
                Dim sq1 As Int32
                ' sq1 defaults to 1, so a voucher with no DocPrintNo reads the T51 column.
                sq1 = 1
                RSSQL = "SELECT DocPrintNo FROM tran1 WHERE vchcode = " & TMPVCHCODE & ""
                If CacheRecordset.State = 1 Then CacheRecordset.Close()
                CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If CacheRecordset.RecordCount > 0 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        sq1 = Val(CacheRecordset.Fields(0).Value)
                    End If
                End If
                ' The print count picks the column, for example DocPrintNo 3 reads T53 and 9 reads
                ' T56. A count of 0 or below matches no branch and keeps T51.
                ABC = "T51"
                If sq1 = 1 Then
                    ABC = "T51"
                ElseIf sq1 = 2 Then
                    ABC = "T52"
                ElseIf sq1 = 3 Then
                    ABC = "T53"
                ElseIf sq1 = 4 Then
                    ABC = "T54"
                ElseIf sq1 = 5 Then
                    ABC = "T55"
                ElseIf sq1 >= 6 Then
                    ABC = "T56"
                End If
                ' As in Invoice_Copy_Type, the row comes from LongValueB, not from the voucher
                ' itself.
                RSSQL = "SELECT " & ABC & " FROM MASTER1 WHERE CODE = " & LongValueB & ""
                If CacheRecordset.State = 1 Then CacheRecordset.Close()
                CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                If CacheRecordset.RecordCount > 0 Then
                    If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                        Invoice_Heading_Type = CacheRecordset.Fields(0).Value
                    End If
                End If
            End If
        Else
            Dim ABC As String
            Dim sq1 As Int32
            sq1 = 1
            ' For companies outside Nepal the heading always comes from the T51 to T56 column
            ' picked by the print count, with the same defaults as above.
            RSSQL = "SELECT DocPrintNo FROM tran1 WHERE vchcode = " & TMPVCHCODE & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    sq1 = Val(CacheRecordset.Fields(0).Value)
                End If
            End If
            ABC = "T51"
            If sq1 = 1 Then
                ABC = "T51"
            ElseIf sq1 = 2 Then
                ABC = "T52"
            ElseIf sq1 = 3 Then
                ABC = "T53"
            ElseIf sq1 = 4 Then
                ABC = "T54"
            ElseIf sq1 = 5 Then
                ABC = "T55"
            ElseIf sq1 >= 6 Then
                ABC = "T56"
            End If
            RSSQL = "SELECT " & ABC & " FROM MASTER1 WHERE CODE = " & LongValueB & ""
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                    Invoice_Heading_Type = CacheRecordset.Fields(0).Value
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Translates the numeric ApprovalStatus of the voucher into a label.
    ''' </summary>
    Function Vch_Approval_Status(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Vch_Approval_Status = ""
        Dim TmpStr As String
        TmpStr = "select ApprovalStatus from  tran1 where  vchcode = " & TMPVCHCODE

        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpStr, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If ((Not IsDBNull(CacheRecordset.Fields(0).Value)) = True) Then


                ' Codes 0 to 6 map to labels in order from "Not Required" to "Approved". Any other
                ' code leaves the result "".
                If (CacheRecordset.Fields(0).Value = 0) Then
                    Vch_Approval_Status = "Not Required"
                ElseIf (CacheRecordset.Fields(0).Value = 1) Then
                    Vch_Approval_Status = "Unverified"
                ElseIf (CacheRecordset.Fields(0).Value = 2) Then
                    Vch_Approval_Status = "Rejected Verification"
                ElseIf (CacheRecordset.Fields(0).Value = 3) Then
                    Vch_Approval_Status = "Verified"
                ElseIf (CacheRecordset.Fields(0).Value = 4) Then
                    Vch_Approval_Status = "Unapproved"
                ElseIf (CacheRecordset.Fields(0).Value = 5) Then
                    Vch_Approval_Status = "Rejected Approval"
                ElseIf (CacheRecordset.Fields(0).Value = 6) Then
                    Vch_Approval_Status = "Approved"
                End If

            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the t4 text of the MastervchApproval row for this voucher with v2 equal to 2 and the
    ''' highest t2.
    ''' </summary>
    Function Vch_Approval_Remark(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Vch_Approval_Remark = ""
        Dim TmpStr As String
        ' TextValue9 selects one of two query dialects. The "Acc_Model" form uses cstr and sorts
        ' on t2 directly; the other uses CONVERT and sorts on t2 as varchar text.
        If TextValue9 = "Acc_Model" Then

            TmpStr = " select  top 1 cstr(t4) from MastervchApproval where code = " & TMPVCHCODE & " and v2 = 2 order by t2 desc   "
        Else
            ' Converting t2 to varchar makes the descending order a text comparison rather than
            ' one on t2's own type.
            TmpStr = " select  top 1 t4 from MastervchApproval where code = " & TMPVCHCODE & " and v2 = 2 order by convert( varchar(30) , t2) desc   "

        End If


        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TmpStr, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If ((Not IsDBNull(CacheRecordset.Fields(0).Value)) = True) Then
                Vch_Approval_Remark = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the T1 text of the MASTER1 record referenced by the voucher's v3 column.
    ''' </summary>
    Function Invoice_Heading(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Invoice_Heading = ""
        Dim RSSQL As String
        ' IN tolerates several matching codes; only the first returned row is read.
        RSSQL = "SELECT T1 FROM MASTER1 WHERE CODE IN (SELECT v3 FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                Invoice_Heading = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Labels the invoice by the length of t10 in the master record referenced by the voucher's v1.
    ''' For example, a 15-character value gives "GST INVOICE", and one of 10 or fewer characters
    ''' gives "INVOICE".
    ''' </summary>
    Function GST_Invoice_Type(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GST_Invoice_Type = ""
        Dim RSSQL As String
        RSSQL = "select t10,name from master1 where code in (select v1 from tran1 where vchcode=" & TMPVCHCODE & ") "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            ' A null t10, or no master row, returns "" rather than "INVOICE".
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                If Len(CacheRecordset.Fields(0).Value) > 10 Then
                    GST_Invoice_Type = "GST INVOICE"
                Else
                    GST_Invoice_Type = "INVOICE"
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the day count between the two dates of this voucher's masteropening row with the
    ''' earliest duedate, as text.
    ''' </summary>
    Function Credit_Days_Invoice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Credit_Days_Invoice = ""
        Dim RSSQL As String
        Dim acabc As String
        ' The inner query orders by duedate and the outer TOP 1 takes that first row; the derived
        ' table needs the alias v.
        RSSQL = "select top 1 * from ( select dated,duedate from masteropening where vchcode =  " & TMPVCHCODE & " order by duedate asc) as v "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If CacheRecordset.RecordCount > 0 Then
            ' DateDiff counts from field 1 (duedate) to field 0 (dated). The result is positive
            ' only when dated falls after duedate.
            acabc = DateDiff(DateInterval.Day, CDate(CacheRecordset.Fields(1).Value), CDate(CacheRecordset.Fields(0).Value))
            Credit_Days_Invoice = acabc
        Else
            ' A voucher with no masteropening rows reports "0" days rather than "".
            Credit_Days_Invoice = "0"
        End If
    End Function

    ''' <summary>
    ''' Same day count as Credit_Days_Invoice, but over the party's own masteropening rows. These
    ''' are the rows with vchcode 0 whose mastercode is the voucher's v1.
    ''' </summary>
    Function Credit_Days_Master(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Credit_Days_Master = ""
        Dim RSSQL As String
        Dim acabc As String
        RSSQL = "select top 1 * from ( select dated,duedate from masteropening where vchcode=0 and mastercode in (select v1 from tran1 where vchcode=" & TMPVCHCODE & ") order by duedate asc) as v"
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            acabc = DateDiff(DateInterval.Day, CDate(CacheRecordset.Fields(1).Value), CDate(CacheRecordset.Fields(0).Value))
            Credit_Days_Master = acabc
        Else
            Credit_Days_Master = "0"
        End If
    End Function
    ''' <summary>
    ''' Returns the voucher date as day, month and four-digit year separated by hyphens.
    ''' </summary>
    Function Voucher_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Voucher_Date = ""
        Dim RSSQL As String
        RSSQL = "SELECT dated from tran1 where VCHCODE = " & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Voucher_Date = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns NepaliDate with its hyphen-separated parts in reverse order, so a year-month-day
    ''' value comes back as day-month-year.
    ''' </summary>
    Function Vch_Date_Nepal(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Vch_Date_Nepal = ""
        Dim RSSQL As String
        Dim M() As String
        RSSQL = "SELECT NepaliDate from tran1 where VCHCODE = " & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Vch_Date_Nepal = CacheRecordset.Fields(0).Value
            End If
        End If
        ' Split of an empty string yields a single element, so a missing date skips the reorder
        ' and stays "". Parts beyond the third are dropped: "a-b-c-d" becomes "c-b-a".
        M = Split(Vch_Date_Nepal, "-")
        If UBound(M) >= 2 Then
            Vch_Date_Nepal = M(2) & "-" & M(1) & "-" & M(0)
        End If
    End Function
    ''' <summary>
    ''' Produces the same reversed NepaliDate as Vch_Date_Nepal; both read the same column and apply
    ''' the same reordering.
    ''' </summary>
    Function Miti(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim M() As String
        Miti = ""
        Dim RSSQL As String
        RSSQL = "SELECT NepaliDate from tran1 where VCHCODE = " & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Miti = CacheRecordset.Fields(0).Value
            End If
        End If
        M = Split(Miti, "-")
        If UBound(M) >= 2 Then
            Miti = M(2) & "-" & M(1) & "-" & M(0)
        End If
    End Function

    ''' <summary>
    ''' Returns VCHNO with leading and trailing spaces removed.
    ''' </summary>
    Function Voucher_Number(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Voucher_Number = ""
        Dim RSSQL As String
        RSSQL = "SELECT VCHNO from tran1 where VCHCODE = " & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Voucher_Number = Trim(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    Function Process_Bom_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Process_Bom_Name = ""
        Dim RSSQL As String
        ' The correlated subquery returns null when v35 matches no master code, and that null
        ' gives "".
        RSSQL = "SELECT (select name from master1 where code = tran1.v35) as bomname from tran1 where VCHCODE = " & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Process_Bom_Name = Trim(CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Transport, TransportID, GR_No and GR_Date each read one column of the voucher's first
    ''' VCHTRANSPORT row and return "" when there is none.
    ''' </summary>
    Function Transport(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Transport = ""
        Dim RSSQL As String
        RSSQL = "SELECT Transport FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                Transport = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    Function TransportID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        TransportID = ""
        Dim RSSQL As String
        RSSQL = "SELECT TransportID FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                TransportID = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    Function GR_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GR_No = ""
        Dim RSSQL As String
        RSSQL = "SELECT GRNo FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                GR_No = CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    Function GR_Date(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GR_Date = ""
        Dim ABC As String
        Dim RSSQL As String
        ' GRNo is fetched alongside DATED only to decide whether the date should be shown.
        RSSQL = "SELECT DATED,GRNo FROM VCHTRANSPORT WHERE VCHCODE=" & TMPVCHCODE & ""
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(RSSQL, CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ABC = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(1).Value) Then
                ABC = CacheRecordset.Fields(1).Value
            End If
            ' The date is printed only when GRNo has non-blank text. A row with a date but a blank
            ' or null GRNo returns "".
            If Len(Trim(ABC)) > 0 Then
                If Not IsDBNull(CacheRecordset.Fields(0).Value) = True Then
                    GR_Date = Format(CacheRecordset.Fields(0).Value, "dd-MM-yyyy")
                End If
            End If
        End If
    End Function

End Class
