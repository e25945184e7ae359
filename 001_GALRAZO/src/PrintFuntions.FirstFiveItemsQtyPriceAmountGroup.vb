' Turns single item rows of a voucher's TRAN2 lines into printable text: a quantity in one of
' three units, a price, an amount, or the name or alias of the item's parent group. Each function
' runs its own query for a fixed serial number (SRNO 1 to 5), with TRANTYPE=1 and the voucher code
' passed in. It reads the first column of the first row returned and either hands that value to a
' formatter or returns it as text. Every function shares CacheRecordset and CacheConnection with
' the rest of the class, so each call closes whatever that recordset held and leaves it open on
' its own result. Callers can call the functions in any order, but they must keep the returned
' string rather than read the recordset, because the next call replaces it. A function returns an
' empty string when no row matches or the value read is null.
Imports System.Data.OleDb
Imports System.Drawing.Printing
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Main-unit quantity of row 5, read from column v145 with its sign flipped, so a stored -12
    ''' reaches KPMainQtyFormat as 12 and a stored 12 reaches it as -12.
    ''' </summary>
    Function Item_Qty_Main_Unit_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        ' Assigning to the function name sets the default result, so every path that finds no
        ' usable value returns this empty string.
        Item_Qty_Main_Unit_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' The voucher code is a Long, so concatenating it adds only digits, as in "VCHCODE= 1042".
        ' The row is chosen by the SRNO literal written into the query, so this function always
        ' reads position 5 of the voucher.
        TMPQUERY1 = "SELECT v145 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " "
        ' The shared recordset may still be open from the previous lookup, and ADO raises an error
        ' when Open is called on an open recordset, so it is closed first; State 1 is ADO's open
        ' state.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        ' Cursor type 2 and lock type 3 are ADO's dynamic cursor and optimistic locking. The
        ' recordset stays open on this result after the function returns, until the next lookup
        ' closes it.
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        ' When no row matches, the empty default stands. When rows exist, only the current
        ' record's first column is read, which is the first row right after Open.
        If CacheRecordset.RecordCount > 0 Then
            ' A null v145 makes the product null as well, so this check also covers a missing
            ' quantity. The look of the number is left entirely to KPMainQtyFormat.
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Main_Unit_Fifth = KPMainQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Sub-unit quantity of row 1, read from V7 with its sign flipped and formatted by
    ''' KPSubQtyFormat.
    ''' </summary>
    Function Item_Qty_Sub_Unit_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Sub_Unit_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' Same sign flip as the main-unit quantity: a V7 of -3.5 is passed on as 3.5. Unlike the
        ' amount functions further down, a positive stored value comes out negative here.
        TMPQUERY1 = "SELECT V7 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            ' A null V7, or no row 1 on the voucher, leaves the empty default, so a printed blank
            ' cannot tell the two cases apart.
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Sub_Unit_First = KPSubQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Sub-unit quantity of row 2, read from V7 negated and formatted by KPSubQtyFormat; it returns
    ''' an empty string when the voucher has no row 2.
    ''' </summary>
    Function Item_Qty_Sub_Unit_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Sub_Unit_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' Only the SRNO literal differs from the row 1 query, so a change to the column or sign
        ' rule has to be made in all five sub-unit functions.
        TMPQUERY1 = "SELECT V7 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Sub_Unit_Second = KPSubQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Sub-unit quantity of row 3, read from V7 negated and formatted by KPSubQtyFormat.
    ''' </summary>
    Function Item_Qty_Sub_Unit_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Sub_Unit_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V7 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Sub_Unit_Third = KPSubQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Sub-unit quantity of row 4, read from V7 negated and formatted by KPSubQtyFormat.
    ''' </summary>
    Function Item_Qty_Sub_Unit_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Sub_Unit_Fourth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V7 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Sub_Unit_Fourth = KPSubQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Sub-unit quantity of row 5, read from V7 negated and formatted by KPSubQtyFormat.
    ''' </summary>
    Function Item_Qty_Sub_Unit_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Sub_Unit_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V7 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Sub_Unit_Fifth = KPSubQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Alternate-unit quantity of row 1, read from V6 with its sign flipped and formatted by
    ''' KPAltQtyFormat.
    ''' </summary>
    Function Item_Qty_Alt_Unit_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Alt_Unit_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' V6 goes through the same negation as the other quantities: a stored -24 is formatted as
        ' 24, and a stored 24 as -24.
        TMPQUERY1 = "SELECT V6 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Alt_Unit_First = KPAltQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Alternate-unit quantity of row 2, read from V6 negated and formatted by KPAltQtyFormat.
    ''' </summary>
    Function Item_Qty_Alt_Unit_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Alt_Unit_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V6 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Alt_Unit_Second = KPAltQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Alternate-unit quantity of row 3, read from V6 negated and formatted by KPAltQtyFormat.
    ''' </summary>
    Function Item_Qty_Alt_Unit_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Alt_Unit_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V6 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Alt_Unit_Third = KPAltQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Alternate-unit quantity of row 4, read from V6 negated and formatted by KPAltQtyFormat.
    ''' </summary>
    Function Item_Qty_Alt_Unit_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Alt_Unit_Fourth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V6 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Alt_Unit_Fourth = KPAltQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Alternate-unit quantity of row 5, read from V6 negated and formatted by KPAltQtyFormat.
    ''' </summary>
    Function Item_Qty_Alt_Unit_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Qty_Alt_Unit_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V6 * -1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Qty_Alt_Unit_Fifth = KPAltQtyFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Price of row 1, read from V2 exactly as stored and formatted by KPPriceFormat.
    ''' </summary>
    Function Item_Price_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Price_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' No sign change is applied to V2, unlike the quantities and amounts, so a stored -40
        ' reaches the formatter as -40.
        TMPQUERY1 = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Price_First = KPPriceFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Price of row 2, read from V2 unchanged and formatted by KPPriceFormat.
    ''' </summary>
    Function Item_Price_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Price_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Price_Second = KPPriceFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Price of row 3, read from V2 unchanged and formatted by KPPriceFormat.
    ''' </summary>
    Function Item_Price_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Price_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Price_Third = KPPriceFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Price of row 4, read from V2 unchanged and formatted by KPPriceFormat.
    ''' </summary>
    Function Item_Price_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Price_Fourth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Price_Fourth = KPPriceFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Price of row 5, read from V2 unchanged and formatted by KPPriceFormat.
    ''' </summary>
    Function Item_Price_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Price_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT V2 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Price_Fifth = KPPriceFormat(CacheRecordset(0).Value)
        End If

    End Function
    ''' <summary>
    ''' Amount of row 1, read from V3 and formatted by NumberToWords.FormatAmount2 with 2 as its
    ''' second argument.
    ''' </summary>
    Function Item_Amount_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Amount_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' The amount prints above zero whichever sign it is stored with (a sale's as a purchase's):
        ' a stored -1875.5 or 1875.5 is passed on as 1875.5.
        TMPQUERY1 = "SELECT IIF(V3 < 0, V3 * -1, V3) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            ' Whatever FormatAmount2 returns is passed back unchanged; a null V3 makes the IIF
            ' result null, which leaves the empty default.
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Amount_First = NumberToWords.FormatAmount2(CacheRecordset(0).Value, 2)
        End If

    End Function
    ''' <summary>
    ''' Amount of row 2, read from V3 made non-negative by IIF and formatted by
    ''' NumberToWords.FormatAmount2.
    ''' </summary>
    Function Item_Amount_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Amount_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT IIF(V3 < 0, V3 * -1, V3) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Amount_Second = NumberToWords.FormatAmount2(CacheRecordset(0).Value, 2)
        End If

    End Function
    ''' <summary>
    ''' Amount of row 3, read from V3 made non-negative and formatted by
    ''' NumberToWords.FormatAmount2.
    ''' </summary>
    Function Item_Amount_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Amount_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT IIF(V3 < 0, V3 * -1, V3) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Amount_Third = NumberToWords.FormatAmount2(CacheRecordset(0).Value, 2)
        End If

    End Function
    ''' <summary>
    ''' Amount of row 4, read from V3 made non-negative and formatted by
    ''' NumberToWords.FormatAmount2.
    ''' </summary>
    Function Item_Amount_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Amount_Fourth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT IIF(V3 < 0, V3 * -1, V3) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Amount_Fourth = NumberToWords.FormatAmount2(CacheRecordset(0).Value, 2)
        End If

    End Function
    ''' <summary>
    ''' Amount of row 5, read from V3 made non-negative and formatted by
    ''' NumberToWords.FormatAmount2.
    ''' </summary>
    Function Item_Amount_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Amount_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT IIF(V3 < 0, V3 * -1, V3) FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE= " & TMPVCHCODE & " "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Amount_Fifth = NumberToWords.FormatAmount2(CacheRecordset(0).Value, 2)
        End If

    End Function
    ''' <summary>
    ''' Name of the parent group of the item on row 1, found through MASTER1 in two steps from the
    ''' row's MASTERCODE1.
    ''' </summary>
    Function Item_Group_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' The innermost query takes the row's MASTERCODE1. The middle one maps that code to its
        ' PARENTGRP in MASTER1, and the outer one returns that group's NAME. For example, an item
        ' code of 501 whose PARENTGRP is 20 yields the NAME stored for code 20. If any link finds
        ' no record, no row comes back and the result stays empty.
        TMPQUERY1 = "SELECT NAME FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            ' The value is converted to String implicitly. If the IN lists match more than one
            ' record, only the first row returned is used.
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_First = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Parent group name of the item on row 2, through the same MASTERCODE1 to PARENTGRP to NAME
    ''' chain.
    ''' </summary>
    Function Item_Group_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT NAME FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Second = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Parent group name of the item on row 3, through the same MASTERCODE1 to PARENTGRP to NAME
    ''' chain.
    ''' </summary>
    Function Item_Group_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT NAME FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Third = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Parent group name of the item on row 4, through the same MASTERCODE1 to PARENTGRP to NAME
    ''' chain.
    ''' </summary>
    Function Item_Group_Fourth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Fourth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT NAME FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=4 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Fourth = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Parent group name of the item on row 5, through the same MASTERCODE1 to PARENTGRP to NAME
    ''' chain.
    ''' </summary>
    Function Item_Group_Fifth(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Fifth = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT NAME FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=5 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Fifth = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Alias of the parent group of the item on row 1. It walks the same chain as the group name
    ''' functions, but reads ALIAS instead of NAME.
    ''' </summary>
    Function Item_Group_Alias_First(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Alias_First = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        ' A group that exists but has a null ALIAS returns an empty string, just as a missing
        ' group does.
        TMPQUERY1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=1 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            ' The alias is converted to String implicitly, and only the first row returned is
            ' used.
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Alias_First = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Alias of the parent group of the item on row 2, read from MASTER1.ALIAS through the same
    ''' chain as the group name.
    ''' </summary>
    Function Item_Group_Alias_Second(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Alias_Second = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=2 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Alias_Second = CacheRecordset(0).Value
        End If

    End Function
    ''' <summary>
    ''' Alias of the parent group of the item on row 3, read from MASTER1.ALIAS through the same
    ''' chain as the group name.
    ''' </summary>
    Function Item_Group_Alias_Third(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Item_Group_Alias_Third = ""
        Dim TMPQUERY1, TMPFIELD1 As String
        TMPQUERY1 = "SELECT ALIAS FROM MASTER1 WHERE CODE IN( SELECT PARENTGRP FROM MASTER1 WHERE CODE IN (SELECT MASTERCODE1 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO=3 AND VCHCODE=" & TMPVCHCODE & ")) "
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(TMPQUERY1, CacheConnection, 2, 3)
        TMPFIELD1 = ""
        If CacheRecordset.RecordCount > 0 Then
            If IsDBNull(CacheRecordset(0).Value) = False Then Item_Group_Alias_Third = CacheRecordset(0).Value
        End If

    End Function


End Class
