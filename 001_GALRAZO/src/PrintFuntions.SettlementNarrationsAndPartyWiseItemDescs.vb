' Builds text for voucher printing from the SETTLEMENT, tran1, tran2, master1 and partyitemcode
' tables, through the shared Recordset2 and Connection2. Every method closes Recordset2 if it is
' open, reopens it on its own query and leaves it open on that result, so a caller that is reading
' Recordset2 loses its rows after calling any of these methods. Settelment_Details joins a
' voucher's nonzero settlement amounts with their account names into one string, and the five
' narration methods each return one narration column from the same settlement row. The four
' item-name methods first read the voucher's tran1 V1 value and use it to choose a party-specific
' item description, falling back to the item's master1 name.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns one string with a "name : amount;" piece for each nonzero amount column of the
    ''' voucher's settlement row, in the fixed order cash, card 1 to card 10, cheque, party. Columns
    ''' that are zero add nothing. If no settlement row is found, the result is "". TMPSRNO does not
    ''' affect the query.
    ''' </summary>
    Public Function Settelment_Details(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim C As String = ""
        Dim V18 As String = "", V3 As String = "", V4 As String = "", V5 As String = "", V6 As String = "", V7 As String = "", V8 As String = ""
        Dim V9 As String = "", V10 As String = "", V11 As String = "", V22 As String = "", V19 As String = "", Va22 As String = ""
        Dim Va18 As String = "", Va3 As String = "", Va4 As String = "", Va5 As String = "", Va6 As String = "", Va7 As String = ""
        Dim Va8 As String = "", Va9 As String = "", Va10 As String = "", Va11 As String = "", Va2 As String = "", Va19 As String = "", Va21 As String = ""
        Dim AS3 As String
        Dim TMPSTR As String

        ' The thirteen amount columns come first so they can be read by position 0 to 12 below.
        ' The account names are then read by their aliases, so new columns must not be inserted in
        ' front of the amounts.
        TMPSTR = "SELECT CASHAMT , CARD1AMT ,CARD2AMT ,CARD3AMT, CARD4AMT , CARD5AMT , CARD6AMT , CARD7AMT , CARD8AMT , CARD9AMT , CARD10AMT  , CHEQUEAMT , PARTYAMT   "
        ' Each scalar subquery turns an account code into its master1 name. It yields NULL when
        ' the code has no match, and it must not match more than one master1 row.
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CASHACC) as casa "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD1ACC) as c1a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD2ACC) as c2a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD3ACC) as c3a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD4ACC) as c4a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD5ACC) as c5a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD6ACC) as c6a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD7ACC) as c7a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD8ACC) as c8a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD9ACC) as c9a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CARD10ACC) as c10a "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.CHEQUEACC) as cqa "
        TMPSTR = TMPSTR & ",(SELECT M1.NAME FROM MASTER1 AS M1 WHERE M1.CODE=SETTLEMENT.PARTYACC) as ptya "
        ' TMPVCHCODE is a Long, so it is concatenated without quotes. Only the first returned row
        ' is read, because the code never calls MoveNext.
        TMPSTR = TMPSTR & " FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & " "

        ' State 1 is adStateOpen. Opening an already open recordset fails, so any earlier query on
        ' the shared Recordset2 is closed first.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        AS3 = ""
        ' When no row is found, every V and Va variable keeps its initial "", and the
        ' concatenation below returns "".
        If Recordset2.RecordCount > 0 Then
            ' An amount is formatted only when it is nonzero. The trailing ";" separates the
            ' pieces in the final string. For example, cash 500 and cheque 200 give the cash piece
            ' followed by the cheque piece, each ending in ";".
            If Recordset2.Fields(0).Value <> 0 Then
                V18 = NumberToWords.FormatAmount(Recordset2.Fields(0).Value, 2) & ";"
            Else
                V18 = ""
            End If
            If Recordset2.Fields(1).Value <> 0 Then
                V3 = NumberToWords.FormatAmount(Recordset2.Fields(1).Value, 2) & ";"
            Else
                V3 = ""
            End If
            If Recordset2.Fields(2).Value <> 0 Then
                V4 = NumberToWords.FormatAmount(Recordset2.Fields(2).Value, 2) & ";"
            Else
                V4 = ""
            End If
            If Recordset2.Fields(3).Value <> 0 Then
                V5 = NumberToWords.FormatAmount(Recordset2.Fields(3).Value, 2) & ";"
            Else
                V5 = ""
            End If
            If Recordset2.Fields(4).Value <> 0 Then
                V6 = NumberToWords.FormatAmount(Recordset2.Fields(4).Value, 2) & ";"
            Else
                V6 = ""
            End If
            If Recordset2.Fields(5).Value <> 0 Then
                V7 = NumberToWords.FormatAmount(Recordset2.Fields(5).Value, 2) & ";"
            Else
                V7 = ""
            End If
            If Recordset2.Fields(6).Value <> 0 Then
                V8 = NumberToWords.FormatAmount(Recordset2.Fields(6).Value, 2) & ";"
            Else
                V8 = ""
            End If
            If Recordset2.Fields(7).Value <> 0 Then
                V9 = NumberToWords.FormatAmount(Recordset2.Fields(7).Value, 2) & ";"
            Else
                V9 = ""
            End If
            If Recordset2.Fields(8).Value <> 0 Then
                V10 = NumberToWords.FormatAmount(Recordset2.Fields(8).Value, 2) & ";"
            Else
                V10 = ""
            End If
            If Recordset2.Fields(9).Value <> 0 Then
                V11 = NumberToWords.FormatAmount(Recordset2.Fields(9).Value, 2) & ";"
            Else
                V11 = ""
            End If
            If Recordset2.Fields(10).Value <> 0 Then
                V22 = NumberToWords.FormatAmount(Recordset2.Fields(10).Value, 2) & ";"
            Else
                V22 = ""
            End If
            If Recordset2.Fields(11).Value <> 0 Then
                V19 = NumberToWords.FormatAmount(Recordset2.Fields(11).Value, 2) & ";"
            Else
                V19 = ""
            End If
            If Recordset2.Fields(12).Value <> 0 Then
                Va22 = NumberToWords.FormatAmount(Recordset2.Fields(12).Value, 2) & ";"
            Else
                Va22 = ""
            End If
            ' A NULL name, which means no master1 match, gives an empty label. Its amount can
            ' still be printed, but without the "name : " prefix.
            If Not IsDBNull(Recordset2.Fields("casa").Value) Then
                Va18 = Recordset2.Fields("casa").Value & " : "
            Else
                Va18 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c1a").Value) Then
                Va3 = Recordset2.Fields("c1a").Value & " : "
            Else
                Va3 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c2a").Value) Then
                Va4 = Recordset2.Fields("c2a").Value & " : "
            Else
                Va4 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c3a").Value) Then
                Va5 = Recordset2.Fields("c3a").Value & " : "
            Else
                Va5 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c4a").Value) Then
                Va6 = Recordset2.Fields("c4a").Value & " : "
            Else
                Va6 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c5a").Value) Then
                Va7 = Recordset2.Fields("c5a").Value & " : "
            Else
                Va7 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c6a").Value) Then
                Va8 = Recordset2.Fields("c6a").Value & " : "
            Else
                Va8 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c7a").Value) Then
                Va9 = Recordset2.Fields("c7a").Value & " : "
            Else
                Va9 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c8a").Value) Then
                Va10 = Recordset2.Fields("c8a").Value & " : "
            Else
                Va10 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c9a").Value) Then
                Va11 = Recordset2.Fields("c9a").Value & " : "
            Else
                Va11 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("c10a").Value) Then
                Va2 = Recordset2.Fields("c10a").Value & " : "
            Else
                Va2 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("cqa").Value) Then
                Va19 = Recordset2.Fields("cqa").Value & " : "
            Else
                Va19 = ""
            End If
            If Not IsDBNull(Recordset2.Fields("ptya").Value) Then
                Va21 = Recordset2.Fields("ptya").Value & " : "
            Else
                Va21 = ""
            End If
        End If
        ' Each amount string is either "" or ends in ";", so the trim test below passes exactly
        ' when that amount was nonzero. The label variable is appended in front of it.
        C = ""
        If Len(Trim(V18)) > 0 Then C = C + Va18 + V18
        If Len(Trim(V3)) > 0 Then C = C + Va3 + V3
        If Len(Trim(V4)) > 0 Then C = C + Va4 + V4
        If Len(Trim(V5)) > 0 Then C = C + Va5 + V5
        If Len(Trim(V6)) > 0 Then C = C + Va6 + V6
        If Len(Trim(V7)) > 0 Then C = C + Va7 + V7
        If Len(Trim(V8)) > 0 Then C = C + Va8 + V8
        If Len(Trim(V9)) > 0 Then C = C + Va9 + V9
        If Len(Trim(V10)) > 0 Then C = C + Va10 + V10
        If Len(Trim(V11)) > 0 Then C = C + Va11 + V11
        ' The variable names do not line up by number here. V22 holds CARD10AMT (field 10) and is
        ' paired with Va2, which holds the c10a name.
        If Len(Trim(V22)) > 0 Then C = C + Va2 + V22
        ' V19 holds CHEQUEAMT (field 11) and is paired with the cheque account name in Va19.
        If Len(Trim(V19)) > 0 Then C = C + Va19 + V19
        ' Va22 holds PARTYAMT (field 12), even though its name starts like a label variable. It is
        ' paired with the party account name in Va21, so it ends up last in the string.
        If Len(Trim(Va22)) > 0 Then C = C + Va21 + Va22
        Return C

    End Function
    ''' <summary>
    ''' Returns the CASHNarr column of the voucher's first settlement row. It returns "" when there
    ''' is no row or when the column is NULL.
    ''' </summary>
    Public Function Settelment_Narration1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR As String, V9 As String, V0 As String = ""
        TMPSTR = "SELECT CASHNarr   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        V9 = ""
        ' V0 starts as "", so both the no-row case and the DBNull case return an empty string
        ' rather than Nothing.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then V0 = Recordset2.Fields(0).Value
        End If
        Return V0
    End Function
    ''' <summary>
    ''' Returns CARD1narr for the voucher. The rest of the method works the same way as
    ''' Settelment_Narration1.
    ''' </summary>
    Public Function Settelment_Narration2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR As String, V9 As String, V0 As String = ""
        TMPSTR = "SELECT CARD1narr   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        V9 = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then V0 = Recordset2.Fields(0).Value
        End If
        Return V0
    End Function
    ''' <summary>
    ''' Returns CARD2narr for the voucher, using the same no-row and NULL handling as
    ''' Settelment_Narration1.
    ''' </summary>
    Public Function Settelment_Narration3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR As String, V9 As String, V0 As String = ""
        TMPSTR = "SELECT CARD2narr   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        V9 = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then V0 = Recordset2.Fields(0).Value
        End If
        Return V0
    End Function
    ''' <summary>
    ''' Returns CARD3narr for the voucher, using the same no-row and NULL handling as
    ''' Settelment_Narration1.
    ''' </summary>
    Public Function Settelment_Narration4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR As String, V9 As String, V0 As String = ""
        TMPSTR = "SELECT CARD3narr   FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        V9 = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then V0 = Recordset2.Fields(0).Value
        End If
        Return V0
    End Function
    ''' <summary>
    ''' The numbering does not follow the columns: this fifth narration method reads CHEQUEnarr, not
    ''' a card column.
    ''' </summary>
    Public Function Settelment_Narration5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim TMPSTR As String, V9 As String, V0 As String = ""
        TMPSTR = "SELECT CHEQUEnarr  FROM SETTLEMENT WHERE VCHCODE=" & TMPVCHCODE & ""

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSTR, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        V9 = ""
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then V0 = Recordset2.Fields(0).Value
        End If
        Return V0
    End Function
    ''' <summary>
    ''' Returns the print name of voucher line TMPSRNO. It uses the Description column from
    ''' partyitemcode for that item and the voucher's V1 code when that value is not NULL. Otherwise
    ''' it uses the item's master1 name. If no matching tran2 line exists, it returns "".
    ''' </summary>
    Public Function Item_Name_Party_Wise_Desc1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim AS1 As String = ""
        Dim AS2 As String
        Dim AS5 As Long = 0
        Dim AS4 As ADODB.Recordset

        ' This first query reads V1 from the voucher's tran1 row. It is then used as the
        ' mastercode key in the description lookup.
        AS2 = "Select V1 from tran1 where vchcode=" & TMPVCHCODE & " "
        AS4 = New ADODB.Recordset
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' If tran1 has no row for the voucher, AS5 stays 0, and the lookup below then searches
        ' partyitemcode with mastercode=0.
        If Recordset2.RecordCount > 0 Then
            AS5 = Recordset2.Fields("V1").Value
        End If

        ' Only tran2 rows with trantype=1 are considered. The vchcode and srno pair picks a single
        ' line, and only its first row is read.
        AS2 = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname"
        ' This subquery must return at most one partyitemcode row for each item and mastercode
        ' pair. NULL, whether from no row or an empty Description, selects the fallback below.
        AS2 = AS2 + " ,(select Description from partyitemcode where itemcode=tran2.mastercode1 and mastercode=" & AS5 & ") as iname1"
        AS2 = AS2 + " from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' A party-specific description takes priority. For example, if the item has master1
            ' name A and partyitemcode Description B for this V1, the method returns B; if
            ' Description is NULL, it returns A.
            If Not IsDBNull(Recordset2.Fields("iname1").Value) Then
                AS1 = Recordset2.Fields("iname1").Value
            Else
                AS1 = Recordset2.Fields("iname").Value
            End If
        End If
        Return AS1
    End Function
    ''' <summary>
    ''' Same lookup as Item_Name_Party_Wise_Desc1, except that the party-specific text comes from
    ''' the Description1 column.
    ''' </summary>
    Public Function Item_Name_Party_Wise_Desc2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim AS1 As String = ""
        Dim AS2 As String
        Dim AS5 As Long = 0
        Dim AS4 As ADODB.Recordset

        AS2 = "Select V1 from tran1 where vchcode=" & TMPVCHCODE & " "
        AS4 = New ADODB.Recordset
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            AS5 = Recordset2.Fields("V1").Value
        End If

        AS2 = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname"
        ' Description1 is the only difference from the first item-name method. The tran1 V1 lookup
        ' and the master1 fallback work the same way.
        AS2 = AS2 + " ,(select Description1 from partyitemcode where itemcode=tran2.mastercode1 and mastercode=" & AS5 & ") as iname1"
        AS2 = AS2 + " from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields("iname1").Value) Then
                AS1 = Recordset2.Fields("iname1").Value
            Else
                AS1 = Recordset2.Fields("iname").Value
            End If
        End If
        Return AS1
    End Function
    ''' <summary>
    ''' Same lookup as Item_Name_Party_Wise_Desc1, except that the party-specific text comes from
    ''' the Description2 column.
    ''' </summary>
    Public Function Item_Name_Party_Wise_Desc3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim AS1 As String = ""
        Dim AS2 As String
        Dim AS5 As Long = 0
        Dim AS4 As ADODB.Recordset

        AS2 = "Select V1 from tran1 where vchcode=" & TMPVCHCODE & " "
        AS4 = New ADODB.Recordset
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            AS5 = Recordset2.Fields("V1").Value
        End If

        AS2 = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname"
        AS2 = AS2 + " ,(select Description2 from partyitemcode where itemcode=tran2.mastercode1 and mastercode=" & AS5 & ") as iname1"
        AS2 = AS2 + " from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields("iname1").Value) Then
                AS1 = Recordset2.Fields("iname1").Value
            Else
                AS1 = Recordset2.Fields("iname").Value
            End If
        End If
        Return AS1
    End Function
    ''' <summary>
    ''' Same lookup as Item_Name_Party_Wise_Desc1, except that the party-specific text comes from
    ''' the Description3 column.
    ''' </summary>
    Public Function Item_Name_Party_Wise_Desc4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String


        Dim AS1 As String = ""
        Dim AS2 As String
        Dim AS5 As Long = 0
        Dim AS4 As ADODB.Recordset

        AS2 = "Select V1 from tran1 where vchcode=" & TMPVCHCODE & " "
        AS4 = New ADODB.Recordset
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            AS5 = Recordset2.Fields("V1").Value
        End If

        AS2 = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname"
        AS2 = AS2 + " ,(select Description3 from partyitemcode where itemcode=tran2.mastercode1 and mastercode=" & AS5 & ") as iname1"
        AS2 = AS2 + " from tran2 where trantype=1 and vchcode=" & TMPVCHCODE & " and srno=" & TMPSRNO & " "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(AS2, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields("iname1").Value) Then
                AS1 = Recordset2.Fields("iname1").Value
            Else
                AS1 = Recordset2.Fields("iname").Value
            End If
        End If
        Return AS1
    End Function

End Class
