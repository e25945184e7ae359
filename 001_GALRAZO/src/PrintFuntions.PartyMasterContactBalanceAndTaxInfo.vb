' Looks up single attributes of a party row in the master1 table by its numeric code and returns
' each one as display text. Every function takes the same path: it builds a one-column query,
' closes the shared DatabaseHandles.Recordset2 if it is open, reopens it on Connection2, and
' copies the first field into a string when a row with a non-null value comes back. Some queries
' read a column directly. Others resolve a stored code to the name of another master1 row through
' a subquery, map small integer codes to fixed labels, or format amounts and dates. Because all
' functions reuse one recordset, each call discards the previous result, so a caller must finish
' reading one value before requesting the next. A missing row, a null column or an unmapped code
' yields an empty string rather than an error.
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column T71 of the party row as text. The Long code is concatenated directly into the
    ''' SQL, so the WHERE clause always compares against a numeric literal; a negative code simply
    ''' becomes "code= -5".
    ''' </summary>
    Public Function Party_PinCode_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T71 from master1 where code= " & TMPMASTCODE & ""
        ' Recordset2 is shared by every function here and by anything else that uses
        ' DatabaseHandles. ADO raises an error when Open is called on an already open recordset,
        ' so any earlier result is closed first and lost to whoever was reading it.
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        ' The recordset is left open after the function returns; only the next call to one of
        ' these functions closes it.
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_PinCode_Master = ""
        ' Both conditions must pass before the read. With no matching row or a null column, cn
        ' keeps its initial empty string. A non-string value is converted implicitly when it is
        ' assigned to the String variable.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Same pattern as the T71 lookup, reading column T72 instead; no conversion or formatting is
    ''' applied to the stored value.
    ''' </summary>
    Public Function Party_Distance_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T72 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Distance_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Reads column T8 unchanged. An empty string comes back both when the party code does not
    ''' exist and when the column is null, so callers cannot tell these cases apart.
    ''' </summary>
    Public Function Party_Email_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T8 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Email_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Reads column T9 as raw text with the same empty-string fallback.
    ''' </summary>
    Public Function Party_Fax_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T9 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Fax_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Reads column T90 and returns it formatted as a date string instead of the raw stored value.
    ''' </summary>
    Public Function Party_Date_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T90 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Date_Master = ""
        ' In the pattern "dd-MM-yyyy", capital MM is the month (lowercase mm would be minutes).
        ' The day and month are padded to two digits and the year has four, so the first day of
        ' the third month comes out as "01-03-" followed by the year.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        Return cn
    End Function
    ''' <summary>
    ''' Reads column T91 with the same day-month-year formatting as the T90 lookup, so both dates
    ''' print identically.
    ''' </summary>
    Public Function Party_DateofAnniversary_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select T91 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_DateofAnniversary_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = Format(DatabaseHandles.Recordset2.Fields(0).Value, "dd-MM-yyyy")
        Return cn
    End Function
    ''' <summary>
    ''' Two-step lookup in a single query. The inner select fetches the code stored in V10 of the
    ''' party row, and the outer select returns the name of the master1 row that has that code.
    ''' </summary>
    Public Function Party_StateName_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V10 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_StateName_Master = ""
        ' If V10 is null or refers to a code with no row, the outer query matches nothing and the
        ' function returns an empty string, exactly as for an unknown party code.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Translates the small integer in V11 into a fixed label instead of returning the number.
    ''' </summary>
    Public Function Party_Type_Of_Dealer_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V11 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Type_Of_Dealer_Master = ""
        ' A single-line If binds each Else to the nearest If, so the comparison chain runs only
        ' after the row-count and null checks pass. Values 21 and 25 both give "Un-Registered", 22
        ' gives "Registered", 23 "Composition" and 24 "UIN Holder". Any other value, such as 20 or
        ' 26, leaves cn empty.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then If DatabaseHandles.Recordset2.Fields(0).Value = 21 Then cn = "Un-Registered" Else If DatabaseHandles.Recordset2.Fields(0).Value = 22 Then cn = "Registered" Else If DatabaseHandles.Recordset2.Fields(0).Value = 23 Then cn = "Composition" Else If DatabaseHandles.Recordset2.Fields(0).Value = 24 Then cn = "UIN Holder" Else If DatabaseHandles.Recordset2.Fields(0).Value = 25 Then cn = "Un-Registered"
        Return cn
    End Function
    ''' <summary>
    ''' Reads the amount in V12 and returns it as formatted text produced by
    ''' NumberToWords.FormatAmount.
    ''' </summary>
    Public Function Party_Opnening_Balance_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V12 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Opnening_Balance_Master = ""
        ' CDbl converts the field to Double before formatting, with 2 passed as the second
        ' argument. A stored value that CDbl cannot convert raises an exception instead of
        ' producing an empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Same amount handling as the V12 lookup, applied to column V13.
    ''' </summary>
    Public Function Party_Previous_Balance_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V13 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Previous_Balance_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code stored in V14 to the name of the referenced master1 row, using the same
    ''' subquery shape as the V10 state lookup.
    ''' </summary>
    Public Function Party_Ship_StateName_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V14 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_StateName_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code in V15 to a name. A missing reference returns an empty string without
    ''' error.
    ''' </summary>
    Public Function Party_Ship_CountryName_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V15 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_CountryName_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Despite the currency wording, V16 is treated as an amount: it goes through CDbl and
    ''' FormatAmount like the balance functions, not through a name lookup.
    ''' </summary>
    Public Function Party_Multi_Opening_Default_Currency_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V16 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Multi_Opening_Default_Currency_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' V17 holds a code, which is resolved to the name of another master1 row rather than formatted
    ''' as a number.
    ''' </summary>
    Public Function Party_Multi_Default_Currency_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V17 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Multi_Default_Currency_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code in V18 to a master1 name through the nested select.
    ''' </summary>
    Public Function Party_City_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V18 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_City_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Uses column V2 as the reference code and returns the matching row's name.
    ''' </summary>
    Public Function Party_CountryName_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V2 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_CountryName_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Resolves V21 to a name in the same way as the other nested lookups.
    ''' </summary>
    Public Function Party_Ship_City_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V21 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Ship_City_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Formats the V24 amount through FormatAmount after CDbl, so it follows the same conversion
    ''' rules as the other amount columns.
    ''' </summary>
    Public Function Party_Max_Credit_Limit_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V24 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Max_Credit_Limit_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Maps the integer in V25 to a fixed tax label. Only values 0 through 9 are recognised.
    ''' </summary>
    Public Function Party_Tax_Type_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V25 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Tax_Type_Master = ""
        ' The chain is read left to right and stops at the first match. For example, 4 gives
        ' "SGST(RCM)" and 9 gives "A.Cess on GST (RCM)". A value of 10 or a negative value matches
        ' no branch, and the function returns an empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then cn = "IGST" Else If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then cn = "CGST" Else If DatabaseHandles.Recordset2.Fields(0).Value = 2 Then cn = "SGST" Else If DatabaseHandles.Recordset2.Fields(0).Value = 3 Then cn = "IGST(RCM)" Else If DatabaseHandles.Recordset2.Fields(0).Value = 4 Then cn = "SGST(RCM)" Else If DatabaseHandles.Recordset2.Fields(0).Value = 5 Then cn = "CGST(RCM)" Else If DatabaseHandles.Recordset2.Fields(0).Value = 6 Then cn = "Cess on GST" Else If DatabaseHandles.Recordset2.Fields(0).Value = 7 Then cn = "A.Cess on GST" Else If DatabaseHandles.Recordset2.Fields(0).Value = 8 Then cn = "Cess on GST(RCM)" Else If DatabaseHandles.Recordset2.Fields(0).Value = 9 Then cn = "A.Cess on GST (RCM)"
        Return cn
    End Function
    ''' <summary>
    ''' Formats the V26 value through FormatAmount with 2 as the second argument, like the monetary
    ''' columns, even though the value is a rate.
    ''' </summary>
    Public Function Party_Annual_Deprition_Rate_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V26 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Annual_Deprition_Rate_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Same formatting for column V27.
    ''' </summary>
    Public Function Party_Half_Deprition_Rate_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V27 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Half_Deprition_Rate_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Same CDbl and FormatAmount handling for column V28.
    ''' </summary>
    Public Function Party_Balance_Company_Act_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V28 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Balance_Company_Act_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
        Return cn
    End Function
    ''' <summary>
    ''' Maps the integer in V29 to one of four labels.
    ''' </summary>
    Public Function Party_ITC_Eligibilty_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V29 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_ITC_Eligibilty_Master = ""
        ' 0 gives "Input Goods", 1 "Input Services", 2 "Capital Goods" and 3 "None". Any other
        ' stored number, such as 4, returns an empty string, which a printed form cannot
        ' distinguish from a null column.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then cn = "Input Goods" Else If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then cn = "Input Services" Else If DatabaseHandles.Recordset2.Fields(0).Value = 2 Then cn = "Capital Goods" Else If DatabaseHandles.Recordset2.Fields(0).Value = 3 Then cn = "None"
        Return cn
    End Function
    ''' <summary>
    ''' Returns column V3 without numeric formatting. A stored 30 is converted implicitly to "30",
    ''' with no decimals, unlike the FormatAmount functions.
    ''' </summary>
    Public Function Party_Credit_Day_Purchase_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V3 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Credit_Day_Purchase_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code in V30 to the name of the referenced master1 row.
    ''' </summary>
    Public Function Party_GST_Category_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V30 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_GST_Category_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Maps the integer in V33 to a transport label.
    ''' </summary>
    Public Function Party_Transport_Mode_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select V33 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Transport_Mode_Master = ""
        ' 0 gives "Road", 1 "Air", 2 "Rail" and 3 "Ship". For example, a stored 2 prints "Rail",
        ' while 5 prints nothing.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then If DatabaseHandles.Recordset2.Fields(0).Value = 0 Then cn = "Road" Else If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then cn = "Air" Else If DatabaseHandles.Recordset2.Fields(0).Value = 2 Then cn = "Rail" Else If DatabaseHandles.Recordset2.Fields(0).Value = 3 Then cn = "Ship"
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code in V34 to a name through the nested select.
    ''' </summary>
    Public Function Party_Category1_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V34 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Category1_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
    ''' <summary>
    ''' Resolves the code in V35 to a name. Like every function here, it closes and reuses
    ''' Recordset2, so the value must be read before any other lookup in this class is called.
    ''' </summary>
    Public Function Party_Category2_Master(ByVal TMPMASTCODE As Long) As String
        Dim cn As String = ""
        Dim PSMSQL As String = "select m.name from master1 as m where m.code=(select V35 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.Recordset2.State = ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(PSMSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Category2_Master = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then cn = DatabaseHandles.Recordset2.Fields(0).Value
        Return cn
    End Function
End Class
