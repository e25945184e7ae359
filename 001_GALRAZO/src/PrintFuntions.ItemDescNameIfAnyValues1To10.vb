' Builds the text for printed item rows from the database. One function gathers up to twenty
' free-text lines stored on a transaction detail row and joins them with a <NewRow> marker. Ten
' near-identical functions each look up the caption of one numbered additional description field
' for the series that the detail row belongs to. Every function queries through the shared
' Recordset2 on Connection2, closing it first if it is open and leaving it open afterwards, so
' each call replaces whatever the previous call loaded. The caption lookups return an empty string
' when no caption row exists and a {REMOVE_BLANK_ROW} marker when the caption is null.
Option Explicit On
Imports ADODB
Imports System
Imports System.IO.File
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the non-blank T1 to T20 texts of the detail row matched by voucher code and serial
    ''' number, in column order and separated by &lt;NewRow&gt;. It returns an empty string when no
    ''' row matches or when every column is null or blank.
    ''' </summary>
    Function Item_Description_Continues(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPDESCNO As Long = 0) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Description_Continues = ""
        ' Both transaction types 1 and 1001 are matched here, unlike the caption lookups below,
        ' which match type 1 only.
        TMPSQLSTR = "SELECT T1,T2,T3,T4,T5,T6,T7,T8,T9,T10,T11,T12,T13,T14,T15,T16,T17,T18,T19,T20 FROM TRAN2 WHERE TRANTYPE in (1,1001) AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        ' State 1 is adStateOpen. ADO cannot open a recordset that is already open, so a recordset
        ' left open by an earlier call must be closed before it is reused.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            ' A column is appended only when it is not null and still has characters after
            ' trimming, so a null or whitespace-only column adds nothing and leaves no empty row.
            ' The value appended is the untrimmed original. Only the current, first record is
            ' read, so if several rows match, the others are ignored.
            If IsDBNull(Recordset2.Fields("T1").Value) = False AndAlso Len(Trim(Recordset2.Fields("T1").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T1").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T2").Value) = False AndAlso Len(Trim(Recordset2.Fields("T2").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T2").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T3").Value) = False AndAlso Len(Trim(Recordset2.Fields("T3").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T3").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T4").Value) = False AndAlso Len(Trim(Recordset2.Fields("T4").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T4").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T5").Value) = False AndAlso Len(Trim(Recordset2.Fields("T5").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T5").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T6").Value) = False AndAlso Len(Trim(Recordset2.Fields("T6").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T6").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T7").Value) = False AndAlso Len(Trim(Recordset2.Fields("T7").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T7").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T8").Value) = False AndAlso Len(Trim(Recordset2.Fields("T8").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T8").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T9").Value) = False AndAlso Len(Trim(Recordset2.Fields("T9").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T9").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T10").Value) = False AndAlso Len(Trim(Recordset2.Fields("T10").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T10").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T11").Value) = False AndAlso Len(Trim(Recordset2.Fields("T11").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T11").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T12").Value) = False AndAlso Len(Trim(Recordset2.Fields("T12").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T12").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T13").Value) = False AndAlso Len(Trim(Recordset2.Fields("T13").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T13").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T14").Value) = False AndAlso Len(Trim(Recordset2.Fields("T14").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T14").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T15").Value) = False AndAlso Len(Trim(Recordset2.Fields("T15").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T15").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T16").Value) = False AndAlso Len(Trim(Recordset2.Fields("T16").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T16").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T17").Value) = False AndAlso Len(Trim(Recordset2.Fields("T17").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T17").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T18").Value) = False AndAlso Len(Trim(Recordset2.Fields("T18").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T18").Value & "<NewRow>"
            If IsDBNull(Recordset2.Fields("T19").Value) = False AndAlso Len(Trim(Recordset2.Fields("T19").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T19").Value & "<NewRow>"
            ' Every appended value, including the last one, is followed by the marker, which the
            ' next step strips.
            If IsDBNull(Recordset2.Fields("T20").Value) = False AndAlso Len(Trim(Recordset2.Fields("T20").Value)) > 0 Then Item_Description_Continues = Item_Description_Continues & Recordset2.Fields("T20").Value & "<NewRow>"
        End If
        ' <NewRow> is eight characters long, so this drops the trailing marker. Example: T1 = A,
        ' T2 null and T3 = B give A<NewRow>B<NewRow>, which is 18 characters; Mid from 1 for 10
        ' leaves A<NewRow>B. The length check keeps an empty result from asking Mid for a negative
        ' length.
        If Item_Description_Continues.Length > 0 Then Item_Description_Continues = Mid(Item_Description_Continues, 1, Item_Description_Continues.Length - 8)
    End Function
    ''' <summary>
    ''' Returns the caption of additional description field 1 for the series of the matched detail
    ''' row. There are three outcomes: an empty string when no caption row exists, the caption text
    ''' when it is present, and {REMOVE_BLANK_ROW} when a caption row exists but its value is null.
    ''' </summary>
    Function Item_Desc1_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc1_Name_If_Any_Value = ""
        ' The subquery takes the SERIESCODE of the type-1 detail rows for this voucher and serial
        ' number. The outer query keeps the caption with SRNO 1 and ADDDESTYPE 1 among master
        ' records with that code. SRNO in the outer query is the field number, not the serial
        ' number passed in.
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=1 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        ' Only the first returned caption is used; with no rows the function keeps its initial
        ' empty string.
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc1_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                ' A null caption yields this marker instead of an empty string, so a caller can
                ' tell a caption row with no text apart from a field that has no caption row.
                Item_Desc1_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as Item_Desc1_Name_If_Any_Value, but for field number 2, with the same three
    ''' possible results.
    ''' </summary>
    Function Item_Desc2_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc2_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=2 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc2_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc2_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 3 variant of the caption lookup. It reuses Recordset2, so a caller must take
    ''' each result before calling the next lookup.
    ''' </summary>
    Function Item_Desc3_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc3_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=3 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc3_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc3_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 4 variant of the caption lookup. It returns the caption, an empty string when
    ''' there is no row, or {REMOVE_BLANK_ROW} when the caption is null.
    ''' </summary>
    Function Item_Desc4_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc4_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=4 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc4_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc4_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 5 variant of the caption lookup. Only the constant SRNO in the outer query
    ''' differs from the other variants.
    ''' </summary>
    Function Item_Desc5_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc5_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=5 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc5_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc5_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 6 variant of the caption lookup. The subquery still filters detail rows on
    ''' transaction type 1 only.
    ''' </summary>
    Function Item_Desc6_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc6_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=6 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc6_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc6_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 7 variant of the caption lookup. If several captions match, the first record
    ''' returned is the one used.
    ''' </summary>
    Function Item_Desc7_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc7_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=7 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc7_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc7_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 8 variant of the caption lookup. It gives the same empty-string or marker
    ''' results as the other variants.
    ''' </summary>
    Function Item_Desc8_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc8_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=8 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc8_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc8_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 9 variant of the caption lookup. Recordset2 is closed before reuse and left
    ''' open on return.
    ''' </summary>
    Function Item_Desc9_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc9_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=9 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc9_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc9_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
    ''' <summary>
    ''' Field number 10 variant, the highest caption field looked up here. It returns an empty
    ''' string, the caption, or {REMOVE_BLANK_ROW} in the same three cases.
    ''' </summary>
    Function Item_Desc10_Name_If_Any_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim TMPSQLSTR As String
        Dim TMPSRNO1 As String
        Dim ITEMDESC As String
        Item_Desc10_Name_If_Any_Value = ""
        TMPSQLSTR = "SELECT CAPTION FROM MASTERADDFLDDESC WHERE SRNO=10 AND ADDDESTYPE=1 AND MASTERCODE IN (SELECT SERIESCODE FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE=" & TMPVCHCODE & ") "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQLSTR, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPSRNO1 = ""
        If Recordset2.RecordCount > 0 Then
            If IsDBNull(Recordset2.Fields(0).Value) = False Then
                Item_Desc10_Name_If_Any_Value = Recordset2.Fields(0).Value
            Else
                Item_Desc10_Name_If_Any_Value = "{REMOVE_BLANK_ROW}"
            End If
        End If
    End Function
End Class
