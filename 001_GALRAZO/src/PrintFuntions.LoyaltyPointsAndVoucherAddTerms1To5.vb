' Builds printable strings for one voucher: loyalty point figures and footer blocks of notes or
' terms. Every method puts TMPVCHCODE into a SQL string and closes the shared
' DatabaseHandles.CacheRecordset if it is open. It then reopens that recordset on CacheConnection,
' reads the result and formats it. The point methods return a two-decimal amount from
' NumberToWords.FormatAmount, without a sign. The terms methods return tag markup whose text is
' wrapped to CharSize by DivideStringByLength. Because all methods reuse one recordset, they must
' run one at a time, and each call discards whatever the previous call left open.
Partial Public Class PrintFuntions
#Region "Point Printing"

    ''' <summary>
    ''' Sums PointsVal over this voucher's VchPoints rows with method=2. This is the same filter as
    ''' CLP_Point_Redeemed, but that method sums Points instead of PointsVal.
    ''' </summary>
    Public Function CLP_Point_Redeemed_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        ' This formatted zero is returned when the sum is NULL, which SQL SUM gives when no rows
        ' match.
        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        ' TMPVCHCODE is a Long, so only its digits and an optional minus sign go into the query
        ' text.
        sqlstr = "select Sum(PointsVal) as Redmpnt From VchPoints Where vchcode=" & TMPVCHCODE & " and method=2 "

        ' In ADO, State 1 means open, and calling Open on an already open recordset raises an
        ' error. That is why it is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' In ADO, 2 and 3 are adOpenDynamic and adLockOptimistic. The query only reads, so the
        ' lock type has no effect on the result.
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        ' An aggregate query with no GROUP BY yields exactly one row, so the NULL test below is
        ' what separates "no points" from a real sum.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value, 2)
                ' The sign is dropped. For example, a sum of -25.5 is passed as 25.5, so a
                ' negative total prints the same as a positive one.
                If DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Redeemed_Amt = MynPurchase
    End Function
    ''' <summary>
    ''' Gives the customer's PointsVal total from all point rows dated strictly before this
    ''' voucher's date. It reads the voucher's tran1 row and totals VchPoints in a correlated
    ''' subquery.
    ''' </summary>
    Public Function CLP_Point_Opening_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        sqlstr = " select v1,vchcode,dated,"
        ' MaintCustMast picks which tran1 column identifies the customer in VchPoints.MasterCode1.
        ' With 0 it is contactcode; any other value uses v1.
        If AppGlobals.LoyaltyPointsSettings.MaintCustMast = 0 Then
            sqlstr = sqlstr & " (select Sum(PointsVal) as OpnPoints From VchPoints Where MasterCode1=tran1.contactcode "
        Else
            sqlstr = sqlstr & " (select Sum(PointsVal) as OpnPoints From VchPoints Where MasterCode1=tran1.v1 "
        End If
        ' A row counts when B1=0. A row with B1=-1 counts only if its DueDate is on or after the
        ' voucher date. Rows with any other B1 are left out. The strict < also excludes rows dated
        ' on the voucher's own date.
        sqlstr = sqlstr & " and dated < tran1.dated and (B1=0 Or (B1=-1 and DueDate >= tran1.dated ))) as opnpnt"
        ' If tran1 has no row for this voucher, RecordCount is 0 and the default zero is returned.
        sqlstr = sqlstr & " from tran1 where vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The outer alias opnpnt is the name read here. The inner alias OpnPoints is never
            ' referenced.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value, 2)
                ' As with the other point methods, the absolute value is printed, so an overdrawn
                ' balance shows no minus sign.
                If DatabaseHandles.CacheRecordset.Fields("opnpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Opening_Amt = MynPurchase
    End Function
    ''' <summary>
    ''' Same query as CLP_Point_Opening_Amt except that the date test is &lt;= instead of &lt;. Rows
    ''' dated on the voucher's own date are therefore included.
    ''' </summary>
    Public Function CLP_Point_Balance_Amt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        sqlstr = " select v1,vchcode,dated,"
        If AppGlobals.LoyaltyPointsSettings.MaintCustMast = 0 Then
            sqlstr = sqlstr & " (select Sum(PointsVal) as OpnPoints From VchPoints Where MasterCode1=tran1.contactcode "
        Else
            sqlstr = sqlstr & " (select Sum(PointsVal) as OpnPoints From VchPoints Where MasterCode1=tran1.v1 "
        End If
        ' For example, with a voucher dated D, a points row dated D is counted here but not in the
        ' Opening variants. A row dated before D with B1=-1 and DueDate before D is counted in
        ' neither.
        sqlstr = sqlstr & " and dated <= tran1.dated and (B1=0 Or (B1=-1 and DueDate >= tran1.dated ))) as opnpnt"
        sqlstr = sqlstr & " from tran1 where vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value, 2)
                If DatabaseHandles.CacheRecordset.Fields("opnpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Balance_Amt = MynPurchase
    End Function

    ''' <summary>
    ''' Sums the Points column over this voucher's rows with method=1. The *_Amt methods sum
    ''' PointsVal instead.
    ''' </summary>
    Public Function CLP_Point_Earned(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        ' The filter here is on vchcode, not on the customer. Only rows attached to this voucher
        ' are counted, whatever their date or B1.
        sqlstr = "select Sum(Points) as ernpnt From VchPoints Where vchcode=" & TMPVCHCODE & " and method=1 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("ernpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("ernpnt").Value, 2)
                If DatabaseHandles.CacheRecordset.Fields("ernpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("ernpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Earned = MynPurchase
    End Function
    ''' <summary>
    ''' Same as CLP_Point_Earned but filtered on method=2. The result is made positive before
    ''' formatting, so a stored negative sum still prints unsigned.
    ''' </summary>
    Public Function CLP_Point_Redeemed(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        sqlstr = "select Sum(Points) as Redmpnt From VchPoints Where vchcode=" & TMPVCHCODE & " and method=2 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value, 2)
                If DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("Redmpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Redeemed = MynPurchase
    End Function
    ''' <summary>
    ''' Gives the opening total in Points rather than PointsVal. Otherwise it uses the same customer
    ''' key choice, strict date test and B1/DueDate filter as CLP_Point_Opening_Amt.
    ''' </summary>
    Public Function CLP_Point_Opening(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        sqlstr = " select v1,vchcode,dated,"
        If AppGlobals.LoyaltyPointsSettings.MaintCustMast = 0 Then
            sqlstr = sqlstr & " (select Sum(Points) as OpnPoints From VchPoints Where MasterCode1=tran1.contactcode "
        Else
            sqlstr = sqlstr & " (select Sum(Points) as OpnPoints From VchPoints Where MasterCode1=tran1.v1 "
        End If
        sqlstr = sqlstr & " and dated < tran1.dated and (B1=0 Or (B1=-1 and DueDate >= tran1.dated ))) as opnpnt"
        sqlstr = sqlstr & " from tran1 where vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value, 2)
                If DatabaseHandles.CacheRecordset.Fields("opnpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Opening = MynPurchase
    End Function
    ''' <summary>
    ''' Gives the balance in Points, with the inclusive &lt;= date test. It is the Points
    ''' counterpart of CLP_Point_Balance_Amt.
    ''' </summary>
    Public Function CLP_Point_Balance(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MynPurchase As String = NumberToWords.FormatAmount(0, 2)
        Dim sqlstr, MynBalance As String
        sqlstr = " select v1,vchcode,dated,"
        If AppGlobals.LoyaltyPointsSettings.MaintCustMast = 0 Then
            sqlstr = sqlstr & " (select Sum(Points) as OpnPoints From VchPoints Where MasterCode1=tran1.contactcode "
        Else
            sqlstr = sqlstr & " (select Sum(Points) as OpnPoints From VchPoints Where MasterCode1=tran1.v1 "
        End If
        sqlstr = sqlstr & " and dated <= tran1.dated and (B1=0 Or (B1=-1 and DueDate >= tran1.dated ))) as opnpnt"
        sqlstr = sqlstr & " from tran1 where vchcode=" & TMPVCHCODE & " "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value) Then
                MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value, 2)
                If DatabaseHandles.CacheRecordset.Fields("opnpnt").Value < 0 Then
                    MynPurchase = NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("opnpnt").Value * -1, 2)
                End If
            End If
        End If
        CLP_Point_Balance = MynPurchase
    End Function

#End Region
#Region "Voucher Print Footer Terms"
    ''' <summary>
    ''' Builds the footer block for the note or term stored with srno=1 on this voucher. For each
    ''' matching row, it outputs a bold Tahoma 10 heading line with the term name, then the term
    ''' text wrapped by DivideStringByLength.
    ''' </summary>
    Public Function Voucher_Add_Terms_1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim sqlstr, MynBalance As String
        Dim TmpChrLen As Integer
        Voucher_Add_Terms_1 = ""
        ' The term name comes from master1 through a correlated subquery on Mastercode. If no
        ' master1 code matches, it yields NULL and the empty-heading branch below is taken.
        sqlstr = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms "
        ' Since srno is fixed at 1, ORDER BY srno does not order rows among themselves. Several
        ' rows with srno=1 come back in an order the query does not fix.
        sqlstr = sqlstr & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=1 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Any recordset left open by a point method or another terms method is closed first, for
        ' the same reason as in the point methods.
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        TmpChrLen = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' The name is inserted into the tag unescaped. A name containing a comma or
                    ' brace will appear inside the Text tag's argument list as is.
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & DatabaseHandles.CacheRecordset.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    ' A NULL name still produces a heading tag with empty text, so every row
                    ' contributes a heading line.
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    ' CharSize is used both as the wrap width for DivideStringByLength and as the
                    ' size argument in the tags. CharAlign sets alignment only in the tags built
                    ' here.
                    MynBalance = MynBalance & DivideStringByLength((DatabaseHandles.CacheRecordset.Fields(1).Value), CharSize) & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    ' A NULL text produces a blank Text line. Here it is preceded by a font tag,
                    ' which the srno 2 to 5 versions do not emit.
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{Text,," & CharSize & "," & CharAlign & "}" & vbCrLf
                End If
                TmpChrLen = TmpChrLen + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Every row appends at least a non-blank heading tag. So the result is empty only when no
        ' vchnotesterms row matched. Otherwise MynBalance is returned with its trailing vbCrLf.
        If Len(Trim(MynBalance)) > 0 Then
            Voucher_Add_Terms_1 = MynBalance
        End If
    End Function
    ''' <summary>
    ''' Same as Voucher_Add_Terms_1 but for srno=2. The only other difference is that a NULL text
    ''' emits a bare Text tag without the font tag.
    ''' </summary>
    Public Function Voucher_Add_Terms_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim sqlstr, MynBalance As String
        Dim TmpChrLen As Integer
        Voucher_Add_Terms_2 = ""
        sqlstr = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms "
        ' Only srno=2 rows are read. Each Voucher_Add_Terms_N method is bound to a single position
        ' and cannot return another.
        sqlstr = sqlstr & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=2 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        TmpChrLen = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & DatabaseHandles.CacheRecordset.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf

                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    MynBalance = MynBalance & DivideStringByLength((DatabaseHandles.CacheRecordset.Fields(1).Value), CharSize) & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    ' This blank line carries no FONT_ON tag. It relies on whatever font state the
                    ' preceding heading line set.
                    MynBalance = MynBalance & "{Text,," & CharSize & "," & CharAlign & "}" & vbCrLf
                End If
                TmpChrLen = TmpChrLen + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Empty string when no srno=2 row exists. Otherwise the heading and text markup for each
        ' row is returned.
        If Len(Trim(MynBalance)) > 0 Then
            Voucher_Add_Terms_2 = MynBalance
        End If
    End Function
    ''' <summary>
    ''' Same as Voucher_Add_Terms_2, reading the srno=3 row or rows for the voucher.
    ''' </summary>
    Public Function Voucher_Add_Terms_3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim sqlstr, MynBalance As String
        Dim TmpChrLen As Integer
        Voucher_Add_Terms_3 = ""
        sqlstr = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms "
        ' The voucher code is the only value taken from the caller. The position is fixed in the
        ' SQL text.
        sqlstr = sqlstr & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=3 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        TmpChrLen = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & DatabaseHandles.CacheRecordset.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf

                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    MynBalance = MynBalance & DivideStringByLength((DatabaseHandles.CacheRecordset.Fields(1).Value), CharSize) & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    ' A NULL text yields a bare Text tag with empty content, as in the srno 2, 4
                    ' and 5 versions.
                    MynBalance = MynBalance & "{Text,," & CharSize & "," & CharAlign & "}" & vbCrLf
                End If
                TmpChrLen = TmpChrLen + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(MynBalance)) > 0 Then
            Voucher_Add_Terms_3 = MynBalance
        End If
    End Function
    ''' <summary>
    ''' Same as Voucher_Add_Terms_2, reading the srno=4 row or rows for the voucher.
    ''' </summary>
    Public Function Voucher_Add_Terms_4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim sqlstr, MynBalance As String
        Dim TmpChrLen As Integer
        Voucher_Add_Terms_4 = ""
        sqlstr = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms "
        ' If no row has srno=4, RecordCount is 0, the loop is skipped and an empty string is
        ' returned.
        sqlstr = sqlstr & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=4 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        TmpChrLen = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & DatabaseHandles.CacheRecordset.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf

                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    ' The wrapped text from DivideStringByLength is followed by vbCrLf, so each
                    ' term's text ends on its own line before the next row's heading.
                    MynBalance = MynBalance & DivideStringByLength((DatabaseHandles.CacheRecordset.Fields(1).Value), CharSize) & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    MynBalance = MynBalance & "{Text,," & CharSize & "," & CharAlign & "}" & vbCrLf
                End If
                TmpChrLen = TmpChrLen + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If Len(Trim(MynBalance)) > 0 Then
            Voucher_Add_Terms_4 = MynBalance
        End If
    End Function
    ''' <summary>
    ''' Same as Voucher_Add_Terms_2, reading the srno=5 row or rows for the voucher.
    ''' </summary>
    Public Function Voucher_Add_Terms_5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim sqlstr, MynBalance As String
        Dim TmpChrLen As Integer
        Voucher_Add_Terms_5 = ""
        sqlstr = "select (select name from master1 where code=vchnotesterms.Mastercode ) as termname,NotesTerms "
        ' Because the query is rebuilt and the shared recordset reopened here, any rows from an
        ' earlier call are gone when this returns.
        sqlstr = sqlstr & " from vchnotesterms where vchcode=" & TMPVCHCODE & " and srno=5 order by srno "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sqlstr, DatabaseHandles.CacheConnection, 2, 3)
        MynBalance = ""
        TmpChrLen = 1
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not DatabaseHandles.CacheRecordset.EOF
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text," & DatabaseHandles.CacheRecordset.Fields(0).Value & "," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf

                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    MynBalance = MynBalance & "{FONT_ON,Tahoma,10}{BOLD_ON}{Text,," & CharSize & "," & CharAlign & "}{BOLD_OFF}" & vbCrLf
                End If

                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    MynBalance = MynBalance & DivideStringByLength((DatabaseHandles.CacheRecordset.Fields(1).Value), CharSize) & vbCrLf
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(1).Value) Then
                    MynBalance = MynBalance & "{Text,," & CharSize & "," & CharAlign & "}" & vbCrLf
                End If
                TmpChrLen = TmpChrLen + 1
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' The Trim check only fails when nothing was appended, so an existing srno=5 row always
        ' produces output, even if both its fields are NULL.
        If Len(Trim(MynBalance)) > 0 Then
            Voucher_Add_Terms_5 = MynBalance
        End If
    End Function

#End Region

End Class
