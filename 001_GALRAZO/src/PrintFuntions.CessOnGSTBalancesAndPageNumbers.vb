' Supplies the values printed in voucher fields. Each public function takes a voucher code and a
' row serial number, queries Connection2 into the shared Recordset2, and returns text, mostly
' formatted to two decimals by FormatAmount2. Every query method closes Recordset2 first if it is
' open, so a result never survives the next call and callers must read each value before asking
' for another. Cess and IGST lookups try gstsummary first and fall back to GSTSummaryOtherVch.
' Running totals cover rows up to and including the given serial number, balances add opening
' figures to transactions dated up to a report date, and the page functions only read the page
' counters.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Drawing.Printing
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Adds the five markup sums over every DiscountMarkup row of the voucher, so the result is the
    ''' same for any serial number; it returns "" when there are no rows or the first sum is null.
    ''' </summary>
    Public Function Markup_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Markup_Grand_Total = ""
        Dim tmpstr As String
        tmpstr = "SELECT sum(MarkupAmount1),sum(MarkupAmount2),sum(MarkupAmount3),sum(MarkupAmount4),sum(MarkupAmount5)  from DiscountMarkup where   VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim res As String
        res = ""
        If Recordset2.RecordCount > 0 Then
            ' Only the first sum is checked for null; a null sum of another level counts as 0.
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                ' For example, sums of 100, 20, 0, 5 and 3 are added and formatted as a total of
                ' 128 to two decimals.
                Markup_Grand_Total = FormatAmount2(CDbl(Recordset2.Fields(0).Value) + RecalculateBalance.Num(Recordset2.Fields(1).Value) + RecalculateBalance.Num(Recordset2.Fields(2).Value) + RecalculateBalance.Num(Recordset2.Fields(3).Value) + RecalculateBalance.Num(Recordset2.Fields(4).Value), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Running total of V44 over TRANTYPE 1 rows up to this serial number: rows 1, 2 and 3 with 10,
    ''' 20 and 30 give 30 when TMPSRNO is 2.
    ''' </summary>
    Public Function Markup_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Markup_Sub_Total = ""
        Dim tmpstr As String
        tmpstr = "SELECT SUM(V44)  FROM TRAN2 WHERE TRANTYPE=1 AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim res As String
        res = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Markup_Sub_Total = FormatAmount2(CDbl(Recordset2.Fields(0).Value), 2)
            End If
        End If
    End Function
    Public Function MRP_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        MRP_Sub_Total = "PENDING *********"
    End Function
    Public Function GST_TAX_Before_Cess_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        GST_TAX_Before_Cess_Sub_Total = "PENDING *********"
    End Function
    Public Function Item_Cost_Amount_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Item_Cost_Amount_Sub_Total = "PENDING *********"
    End Function
    ''' <summary>
    ''' Reads the single gstsummary row for this voucher and serial number and returns its
    ''' Surchargeamt without sign.
    ''' </summary>
    Public Function Cess_On_GST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cess_On_GST_Amount = ""
        Dim tmpstr As String
        tmpstr = "SELECT Surchargeamt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        ' The fallback table is read only when gstsummary has no matching row; a matching row
        ' whose value is null still returns "".
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Cess_On_GST_Amount = FormatAmount2(CDbl(Recordset2.Fields(0).Value), 2)
                ' The sign is dropped after formatting, so -18 becomes 18.
                If CDbl(Cess_On_GST_Amount) < 0 Then
                    Cess_On_GST_Amount = CStr(CDbl(Cess_On_GST_Amount) * (-1))
                End If
            End If
        Else
            tmpstr = "SELECT Surchargeamt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    Cess_On_GST_Amount = FormatAmount2(CDbl(Recordset2.Fields(0).Value), 2)
                    If CDbl(Cess_On_GST_Amount) < 0 Then
                        Cess_On_GST_Amount = CStr(CDbl(Cess_On_GST_Amount) * (-1))
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup and fallback as Cess_On_GST_Amount, but on ACessAmt.
    ''' </summary>
    Public Function Add_Cess_On_GST_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Add_Cess_On_GST_Amount = ""
        Dim tmpstr As String
        tmpstr = "SELECT ACessAmt FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Add_Cess_On_GST_Amount = FormatAmount2(CDbl(Recordset2.Fields(0).Value), 2)
                If CDbl(Add_Cess_On_GST_Amount) < 0 Then
                    Add_Cess_On_GST_Amount = CStr(CDbl(Add_Cess_On_GST_Amount) * (-1))
                End If
            End If
        Else
            tmpstr = "SELECT ACessAmt FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    Add_Cess_On_GST_Amount = FormatAmount2(CDbl(Recordset2.Fields(0).Value), 2)
                    If CDbl(Add_Cess_On_GST_Amount) < 0 Then
                        Add_Cess_On_GST_Amount = CStr(CDbl(Add_Cess_On_GST_Amount) * (-1))
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the raw ACessRate, converted to text implicitly rather than through FormatAmount2,
    ''' so its decimals are not fixed to two.
    ''' </summary>
    Public Function Add_Cess_On_GST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Add_Cess_On_GST_Perc = ""
        Dim tmpstr As String
        tmpstr = "SELECT ACessRate FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Add_Cess_On_GST_Perc = Recordset2.Fields(0).Value
                ' The sign test is made on the field value itself, so a rate of -2 is returned as
                ' 2.
                If Recordset2.Fields(0).Value < 0 Then
                    Add_Cess_On_GST_Perc = Recordset2.Fields(0).Value * (-1)
                End If
            End If
        Else
            tmpstr = "SELECT ACessRate FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    Add_Cess_On_GST_Perc = Recordset2.Fields(0).Value
                    If Recordset2.Fields(0).Value < 0 Then
                        Add_Cess_On_GST_Perc = Recordset2.Fields(0).Value * (-1)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Same as Add_Cess_On_GST_Perc, but on the Surcharge column, with the same fallback to
    ''' GSTSummaryOtherVch when gstsummary has no row.
    ''' </summary>
    Public Function Cess_On_GST_Perc(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Cess_On_GST_Perc = ""
        Dim tmpstr As String
        tmpstr = "SELECT Surcharge FROM gstsummary WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Cess_On_GST_Perc = Recordset2.Fields(0).Value
                If Recordset2.Fields(0).Value < 0 Then
                    Cess_On_GST_Perc = Recordset2.Fields(0).Value * (-1)
                End If
            End If
        Else
            tmpstr = "SELECT Surcharge FROM GSTSummaryOtherVch WHERE SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    Cess_On_GST_Perc = Recordset2.Fields(0).Value
                    If Recordset2.Fields(0).Value < 0 Then
                        Cess_On_GST_Perc = Recordset2.Fields(0).Value * (-1)
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Balance as of RepDate: the account's v12 plus the sum of its tran2 v8 rows dated up to then,
    ''' plus CurrentAmt. With v12 = 1000, v8 total = -250 and CurrentAmt = 50 the result is 800.
    ''' </summary>
    Public Function GetAccountBalance(MasterCode As Long, RepDate As Date, Optional CurrentAmt As Double = 0) As Double
        ' CurrentAmt alone is returned when the query gives no row or a null total.
        GetAccountBalance = CurrentAmt

        Dim Str As String
        Str = " select sum(AccBal) as AccBalance from ("
        Str = Str & " select v12  as AccBal from master1 where code= " & MasterCode & " "
        ' The outer SUM skips nulls, so an account with no tran2 rows yields v12 alone, and a
        ' missing master1 row yields the tran2 sum alone.
        Str = Str & " union all Select sum(v8) as AccBal from tran2 where [Mastercode1]  = " & MasterCode & " and  [dated] <= " & FormatDate(RepDate, 0, False) & " ) as v"

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Str, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                If Not IsDBNull(Recordset2.Fields("AccBalance").Value) Then
                    GetAccountBalance = FormatAmount2(Recordset2.Fields("AccBalance").Value + CurrentAmt, 2)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Same as GetAccountBalance, except rows of the given voucher are left out even when they are
    ''' dated on or before RepDate.
    ''' </summary>
    Public Function GetAccountPrevBalance(MasterCode As Long, RepDate As Date, Vchcode As Long, Optional CurrentAmt As Double = 0) As Double
        GetAccountPrevBalance = CurrentAmt

        Dim Str As String
        Str = " select sum(AccBal) as AccBalance from (select v12  as AccBal from master1 where code= " & MasterCode & " union all Select sum(v8) as AccBal from tran2 where [Mastercode1]  = " & MasterCode & " and  [dated] <= " & FormatDate(RepDate, 0, False) & " and [vchcode] <> " & Vchcode & " ) as v"

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Str, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                If Not IsDBNull(Recordset2.Fields("AccBalance").Value) Then
                    GetAccountPrevBalance = FormatAmount2(Recordset2.Fields("AccBalance").Value + CurrentAmt, 2)
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Wraps a date string for SQL: hash delimiters when ActiveModel is "Acc_Model", single quotes
    ''' otherwise. The padding spaces let it be concatenated straight into a query.
    ''' </summary>
    Public Function getDate(ByRef KPDate As String) As String
        getDate = ""
        If ActiveModel = "Acc_Model" Then
            getDate = " #" & KPDate & "# "
        Else
            getDate = " '" & KPDate & "' "
        End If
    End Function
    ''' <summary>
    ''' Stock as of RepDate for an item and the second master code: tran2 v1 rows with a nonzero
    ''' voucher code up to the date, plus masteropnitem v1. It has no declared return type, so it
    ''' returns Object.
    ''' </summary>
    Public Function GetStkBalance(ItemMasterCode As Long, MCMasterCode As Long, RepDate As Date, Optional CurrentAmt As Double = 0, Optional CurrentVchcode As Double = 0)
        Dim StkBal As Double
        ' CurrentAmt is only the fallback for no row or a null total; unlike GetAccountBalance it
        ' is not added to the sum.
        GetStkBalance = CurrentAmt

        Dim Str As String

        ' Rows with vchcode 0 are excluded from the tran2 part; the masteropnitem part below
        ' supplies the opening quantity instead.
        Str = " select sum(opnstock) as opnstockTotal from ( select sum(v1) as opnstock from tran2 as t  where t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & " and t.vchcode <> 0 and t.dated <=  " & FormatDate(RepDate, 0, False) & ""
        Str = Str & " union all"
        Str = Str & " select (v1) as opnstock    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode & "  ) as v"

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Str, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            StkBal = 0
            ' The total is formatted to two decimals, so a total of 12.345 comes back rounded to
            ' two places.
            If IsDBNull(Recordset2.Fields("opnstockTotal").Value) = False Then
                GetStkBalance = FormatAmount2(CDbl(Recordset2.Fields("opnstockTotal").Value), 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Simply adds one to CurrentPage, so on the last page it gives TotalPages + 1.
    ''' </summary>
    Public Function Next_Page_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Next_Page_No = (CurrentPage + 1)
    End Function
    Public Function Page_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Page_No = CurrentPage
    End Function
    ''' <summary>
    ''' No lower bound is applied, so on page 1 this returns 0.
    ''' </summary>
    Public Function Previous_Page_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Previous_Page_No = (CurrentPage - 1)
    End Function
    ''' <summary>
    ''' Returns TotalPages as text; it must already be set before printing starts for this value to
    ''' be final.
    ''' </summary>
    Public Function Total_Page_Nos(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Total_Page_Nos = TotalPages
    End Function
    ''' <summary>
    ''' Running total of V11 over TRANTYPE 1 and 5 rows up to this serial number, returned without
    ''' sign.
    ''' </summary>
    Public Function Amount_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Amount_Total = ""

        Dim tmpstr As String
        ' With group printing on, BasisGrp picks the filter: 0 on mastercode1, 1 on mastercode1
        ' values whose master1 parentgrp matches, 2 on mastercode2, 3 on the text column T21.
        If GrpPrinting = False Then
            tmpstr = "SELECT sum(V11)  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        Else
            ' Val turns BasisValue into a number for the numeric filters, so non-numeric text
            ' becomes 0.
            If BasisGrp = 0 Then
                tmpstr = "SELECT sum(V11)  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO <= " & TMPSRNO & "  and mastercode1=" & Val(BasisValue) & " AND VCHCODE= " & TMPVCHCODE & " "
            Else
                If BasisGrp = 1 Then
                    tmpstr = "SELECT sum(V11)  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO <= " & TMPSRNO & " and mastercode1 in (select code from master1 where parentgrp =   " & Val(BasisValue) & " ) AND VCHCODE= " & TMPVCHCODE & " "
                Else
                    If BasisGrp = 2 Then
                        tmpstr = "SELECT sum(V11)  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO <= " & TMPSRNO & " and mastercode2 = " & Val(BasisValue) & " AND VCHCODE= " & TMPVCHCODE & " "
                    Else
                        If BasisGrp = 3 Then
                            ' Single quotes in BasisValue are doubled so the text literal stays
                            ' intact.
                            tmpstr = "SELECT sum(V11)  FROM TRAN2 WHERE TRANTYPE in (1,5) AND SRNO <= " & TMPSRNO & " and T21 = '" & Replace(BasisValue, "'", "''") & "' AND VCHCODE= " & TMPVCHCODE & " "
                        End If
                    End If
                End If
            End If
        End If


        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                ' A negative sum is printed as positive: -1500 is formatted as 1500.
                If Recordset2.Fields(0).Value < 0 Then
                    Amount_Total = FormatAmount2(Recordset2.Fields(0).Value * (-1), 2)
                Else
                    Amount_Total = FormatAmount2(Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Whole-voucher V3 total over TRANTYPE 1 rows only; the serial number is not applied, so every
    ''' row gets the same figure, without sign.
    ''' </summary>
    Public Function Amount_Before_Tax_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Amount_Before_Tax_Total = ""
        Dim tmpstr As String
        tmpstr = "SELECT sum(V3)  FROM TRAN2 WHERE TRANTYPE=1  AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                If Recordset2.Fields(0).Value < 0 Then
                    Amount_Before_Tax_Total = FormatAmount2(Recordset2.Fields(0).Value * (-1), 2)
                Else
                    Amount_Before_Tax_Total = FormatAmount2(Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Running IGST total over gstsummary rows up to this serial number, with GSTSummaryOtherVch as
    ''' the fallback.
    ''' </summary>
    Public Function IGST_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        IGST_Total = ""
        Dim tmpstr As String
        tmpstr = "SELECT sum(igstamt) FROM gstsummary WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tmpres As String
        tmpres = ""
        ' A SUM query always returns one row, null when nothing matches, so the null test here is
        ' what makes the fallback table get read; the inner test repeats it.
        If Recordset2.RecordCount > 0 AndAlso IsDBNull(Recordset2.Fields(0).Value) = False Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                IGST_Total = FormatAmount2(Recordset2.Fields(0).Value, 2)
            End If
        Else
            ' Unlike the gstsummary branch, a negative sum from this table keeps its sign, since
            ' neither branch removes it.
            tmpstr = "SELECT sum(igstamt) FROM GSTSummaryOtherVch WHERE SRNO <= " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
            If Recordset2.State = 1 Then Recordset2.Close()
            Recordset2.Open(tmpstr, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Recordset2.RecordCount > 0 Then
                If IsDBNull(Recordset2.Fields(0).Value) = False Then
                    IGST_Total = FormatAmount2(Recordset2.Fields(0).Value, 2)
                End If
            End If
        End If
    End Function

End Class
