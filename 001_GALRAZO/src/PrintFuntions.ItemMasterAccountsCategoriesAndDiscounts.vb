' Looks up single attributes of one item record in the master1 table and returns each one as
' display text for printing, with one public function per attribute, all keyed by the item's
' master code. Every function builds a SQL string, closes the shared
' DatabaseHandles.CacheRecordset if it is open, reopens it on DatabaseHandles.CacheConnection and
' reads the first field of the first row. Three result shapes recur: a V column holding another
' master1 code whose name is fetched through a subquery, a numeric V column passed through
' NumberToWords.FormatAmount, and a small integer code mapped to a fixed label. Category names
' come instead from the mastercategory table, with one slot number per function. All functions
' share one recordset and leave it open, so each call discards whatever that recordset held
' before, and callers must not interleave these calls with their own reads of it.
Imports ADODB
Imports System.Data.SqlClient

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the name of the master1 row whose code is stored in column V34 of the item row. For
    ''' example, item code 1050 whose V34 holds 2001 yields the name of row 2001. The result is an
    ''' empty string when the item is absent, when V34 points at no row, or when that row's name is
    ''' null.
    ''' </summary>
    Public Function Item_Sales_Account_Name_Master(ByVal TMPMASTCODE As Int64) As String
        ' Seeding the function-name variable with an empty string makes every path that skips the
        ' assignment below return empty text rather than Nothing.
        Item_Sales_Account_Name_Master = ""

        ' The code is concatenated straight into the SQL text. CStr of an Int64 gives only digits
        ' and an optional minus sign, so 1050 becomes "... where code= 1050)". The inner select is
        ' used as a scalar, so it must yield at most one value. A missing item makes it null, and
        ' the outer select then matches no row.
        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V34 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        ' The shared recordset is still open from whichever lookup ran last, because none of these
        ' functions closes it on return. Opening an already open ADO recordset raises an error, so
        ' it is closed first.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset opens with a dynamic cursor and optimistic locking on the shared cache
        ' connection. The function only reads the first field, so nothing is written back through
        ' it.
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        ' The RecordCount test above zero is the only guard before Fields(0) is touched. A count
        ' of zero or less leaves the empty default in place.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A matching row can still carry a null name. CStr on DBNull would throw, so the null
            ' case is filtered out here and returns empty.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Sales_Account_Name_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Same name lookup as the sales account function, but it follows column V35. The item row's
    ''' V35 holds a master1 code, and that row's name is returned, or empty when any link in the
    ''' chain is missing.
    ''' </summary>
    Public Function Item_Purchase_Account_Name_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Purchase_Account_Name_Master = ""

        ' Only the referenced column differs from the other name lookups. Pointing this at another
        ' V column changes which linked master is named, with no other change needed.
        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V35 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Purchase_Account_Name_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Name lookup through column V36 of the item row. It follows the same close, reopen and
    ''' null-check sequence, and the result is empty if the item or the linked master is missing.
    ''' </summary>
    Public Function Item_MC_Name_Master(ByVal TMPMASTCODE As Int64) As String
        Item_MC_Name_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V36 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_MC_Name_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Name lookup through column V37. The linked master1 row is found by code, so a V37 of 0 or
    ''' null only yields a name if master1 holds a row with that code.
    ''' </summary>
    Public Function Item_Vendor_Name_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Vendor_Name_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V37 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Vendor_Name_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves column V38 of the item row to the name of the master it points at. The result is
    ''' empty when nothing is linked.
    ''' </summary>
    Public Function Item_Default_Sale_Unit_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Default_Sale_Unit_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V38 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Default_Sale_Unit_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves column V39 to a master name by the same subquery pattern. A missing item and an
    ''' unlinked V39 both give an empty string, so callers cannot tell them apart.
    ''' </summary>
    Public Function Item_Default_Purchase_Unit_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Default_Purchase_Unit_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V39 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Default_Purchase_Unit_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves column V4, a lower-numbered column than the V34–V40 group, to a master name. The
    ''' mechanism is identical to the other name lookups.
    ''' </summary>
    Public Function Item_Alt_Unit_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Alt_Unit_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V4 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Alt_Unit_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves column V40 of the item row to the name of the master it holds the code of.
    ''' </summary>
    Public Function Item_Tax_Category_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Tax_Category_Master = ""

        ' If several master1 rows shared the item's code, the scalar subquery would return more
        ' than one value and the query would fail, so item codes must be unique in master1.
        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V40 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Tax_Category_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Unlike the name lookups, this reads V41 directly from the item row with no subquery and
    ''' formats the value as a number rather than resolving a name.
    ''' </summary>
    Public Function Item_Sale_Disount_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Sale_Disount_Master = ""

        ' The query returns at most the one column of the item row, e.g. "select V41 from master1
        ' where code= 1050". An unknown code returns no rows.
        Dim MyStr As String = "select V41 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CDbl turns the stored value into a Double before NumberToWords.FormatAmount is
                ' called with 2 as its second argument. A null V41 never reaches this line and
                ' yields an empty string, not a formatted zero.
                Item_Sale_Disount_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads V42 from the item row and formats it through FormatAmount with the same null and
    ''' missing-row handling as the sale discount.
    ''' </summary>
    Public Function Item_Purchase_Disount_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Purchase_Disount_Master = ""

        Dim MyStr As String = "select V42 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The value is read as a number, so V42 must hold something CDbl can convert. Null
                ' is already excluded by the check above.
                Item_Purchase_Disount_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Numeric read of V43, formatted like the discount values. An empty string means no row or a
    ''' null column.
    ''' </summary>
    Public Function Item_Sale_Markup_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Sale_Markup_Master = ""

        Dim MyStr As String = "select V43 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Sale_Markup_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Numeric read of V44, formatted with FormatAmount and argument 2, giving the same result
    ''' shape as V41 to V43.
    ''' </summary>
    Public Function Item_Purchase_Markup_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Purchase_Markup_Master = ""

        Dim MyStr As String = "select V44 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Purchase_Markup_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' V45 stores a small integer that is translated into a fixed label. Any value outside 0 to 3,
    ''' such as 4, matches no branch, and the function returns an empty string.
    ''' </summary>
    Public Function Item_Type_Of_Item_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Type_Of_Item_Master = ""

        Dim MyStr As String = "select V45 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The field is reread for each comparison instead of being held in a local. The
                ' chain stops at the first match, so a stored 2 fails the 0 and 1 tests and
                ' returns "Services".
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    Item_Type_Of_Item_Master = "Trading"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    Item_Type_Of_Item_Master = "Manufacturing"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    Item_Type_Of_Item_Master = "Services"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    Item_Type_Of_Item_Master = "Assembly"
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the name of the item's category in slot 1. Each mastercategory row ties an item
    ''' (mastercode) to a category master (catecode) for one slot number (sno), and that master's
    ''' name is read from master1.
    ''' </summary>
    Public Function Item_Category1_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Category1_Master = ""

        ' If the item has no row for slot 1, the subquery is null and no name matches, giving an
        ' empty string. Two rows with the same mastercode and sno would make the scalar subquery
        ' fail, so that pair must be unique.
        Dim MyStr As String = "select m.name from master1 as m where m.code=(select catecode from mastercategory where sno = 1 and  mastercode = " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Category1_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Same as the slot 1 lookup but with sno = 2. Item code 1050 with a mastercategory row (sno 2,
    ''' catecode 3007) returns the name of master 3007.
    ''' </summary>
    Public Function Item_Category2_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Category2_Master = ""

        ' Only the literal slot number in the subquery separates the five category functions.
        Dim MyStr As String = "select m.name from master1 as m where m.code=(select catecode from mastercategory where sno = 2 and  mastercode = " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Category2_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Category name for slot 3, with the same mastercategory-to-master1 chain and empty result
    ''' when the slot is unset.
    ''' </summary>
    Public Function Item_Category3_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Category3_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select catecode from mastercategory where sno = 3 and  mastercode = " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Category3_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Category name for slot 4. A slot left unfilled for the item returns an empty string rather
    ''' than raising an error.
    ''' </summary>
    Public Function Item_Category4_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Category4_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select catecode from mastercategory where sno = 4 and  mastercode = " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Category4_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Category name for slot 5, the highest slot these functions read. A slot 6 would need another
    ''' function with sno = 6.
    ''' </summary>
    Public Function Item_Category5_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Category5_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select catecode from mastercategory where sno = 5 and  mastercode = " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Category5_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Resolves column V48 of the item row to a master name through the master1 subquery.
    ''' </summary>
    Public Function Item_Tax_Goods_Service_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Tax_Goods_Service_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V48 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Tax_Goods_Service_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function
    ''' <summary>
    ''' Unlike the sale discount function, which formats V41 as a number, this treats V49 as a
    ''' master code and returns the linked master's name.
    ''' </summary>
    Public Function Item_Sale_Specific_Discount_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Sale_Specific_Discount_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V49 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Sale_Specific_Discount_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads V5 directly and formats it as a number, like the discount values. It is not resolved
    ''' to a name even though it sits next to the unit columns V4 and V8.
    ''' </summary>
    Public Function Item_Alt_Conversion_Factor_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Alt_Conversion_Factor_Master = ""

        Dim MyStr As String = "select V5 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CDbl runs only after the null check, so a null V5 gives an empty string and a
                ' stored 0 is formatted rather than skipped.
                Item_Alt_Conversion_Factor_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Treats V50 as a master code and returns that master's name. The result is empty when the
    ''' column is null or points at no row.
    ''' </summary>
    Public Function Item_Purchase_Specific_Discount_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Purchase_Specific_Discount_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V50 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Purchase_Specific_Discount_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves V51 to a linked master's name, mirroring the V49 and V50 lookups.
    ''' </summary>
    Public Function Item_Sale_Specific_Markup_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Sale_Specific_Markup_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V51 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Sale_Specific_Markup_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves V52 to a linked master's name. It is the last of the name lookups in the V49 to V52
    ''' run.
    ''' </summary>
    Public Function Item_Purchase_Specific_Markup_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Purchase_Specific_Markup_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V52 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Purchase_Specific_Markup_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' V53 holds a code translated into one of three labels for 0, 1 and 2. Any other value, or a
    ''' null, returns an empty string.
    ''' </summary>
    Public Function Item_Pick_Item_Info_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Pick_Item_Info_Master = ""

        Dim MyStr As String = "select V53 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The comparisons rely on late-bound equality against the field value. A stored 1
                ' skips the first branch and returns "From Item Description".
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    Item_Pick_Item_Info_Master = "Not Required"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    Item_Pick_Item_Info_Master = "From Item Description"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    Item_Pick_Item_Info_Master = "From Item Add. Feild"
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' V54 holds a code from 0 to 4 that selects one of five labels. Values outside that range fall
    ''' through every branch and return empty.
    ''' </summary>
    Public Function Item_Saleman_Mode_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Saleman_Mode_Master = ""

        Dim MyStr As String = "select V54 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The branches are tested in order and the first match wins. A stored 3 fails the
                ' 0, 1 and 2 tests and returns "Per Alt Qty.".
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    Item_Saleman_Mode_Master = "Percentage"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    Item_Saleman_Mode_Master = "Lumpsum Amt"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    Item_Saleman_Mode_Master = "Per Main Qty."
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    Item_Saleman_Mode_Master = "Per Alt Qty."
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 4 Then
                    Item_Saleman_Mode_Master = "Per Sub Qty."
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Numeric read of V55, formatted by FormatAmount with argument 2 like the discount and markup
    ''' columns.
    ''' </summary>
    Public Function Item_Saleman_Commission_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Saleman_Commission_Master = ""

        Dim MyStr As String = "select V55 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Saleman_Commission_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns V6 as raw text via CStr with no label mapping. A numeric code stored there is shown
    ''' as its digits, e.g. 1 becomes "1".
    ''' </summary>
    Public Function Item_Alt_Conversion_Type_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Alt_Conversion_Type_Master = ""

        Dim MyStr As String = "select V6 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CStr is applied only after the DBNull check, so a null V6 returns an empty
                ' string instead of throwing.
                Item_Alt_Conversion_Type_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

    ''' <summary>
    ''' Numeric read of V7, converted with CDbl and formatted with FormatAmount. A missing item or
    ''' null column gives an empty string.
    ''' </summary>
    Public Function Item_Alt_Opening_Balance_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Alt_Opening_Balance_Master = ""

        Dim MyStr As String = "select V7 from master1 where code= " & CStr(TMPMASTCODE) & ""

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Alt_Opening_Balance_Master = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Resolves column V8 to the name of the master it points at. It follows the same pattern as
    ''' the V4 lookup and leaves the shared recordset open for the next call to close.
    ''' </summary>
    Public Function Item_Sub_Unit_Master(ByVal TMPMASTCODE As Int64) As String
        Item_Sub_Unit_Master = ""

        Dim MyStr As String = "select m.name from master1 as m where m.code=(select V8 from master1 where code= " & CStr(TMPMASTCODE) & ")"

        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(MyStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim TRS As String = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Item_Sub_Unit_Master = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

    End Function

End Class
