' Looks up master, parameter, GST, critical-level, voucher and series data with single-query ADO
' reads over DatabaseHandles.Connection2, each returning a scalar, a flag or a filled structure.
' Every lookup opens its own client-side recordset, so RecordCount gives a real count and the ">
' 0" tests mean "at least one row". No state is kept between calls and no call order is needed.
' Several functions also hand back extra values through ByRef arguments. Free-text inputs have
' single quotes doubled before they are put into the SQL; numeric and date arguments are joined in
' as their string form.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class MasterService

    Public Function MasterParameterCode2Name(ByVal Master_Code As String) As String
        ' Errors, including query failures, are skipped, so any failure leaves the empty-string
        ' default set below as the result.
        On Error Resume Next
        Dim strSql As String
        Dim rsTemp As ADODB.Recordset
        Dim strFields As String


        MasterParameterCode2Name = ""

        ' Only codes with the "@#@#@#" prefix are looked up; any other input is returned unchanged
        ' as its own name.
        If Left(Master_Code, 6) = "@#@#@#" Then
            strSql = "Select Name  from PreDefineParameter where [MasterCode] = ?"

            ' Replace strips every occurrence of the marker, not only the prefix. For example,
            ' "@#@#@#12" becomes "12", which is then matched against MasterCode.
            Dim strParamCode As String = Replace(Master_Code, "@#@#@#", "")
            Dim cmdTemp As ADODB.Command = New ADODB.Command
            cmdTemp.ActiveConnection = DatabaseHandles.Connection2
            cmdTemp.CommandText = strSql
            cmdTemp.CommandType = ADODB.CommandTypeEnum.adCmdText
            ' The parameter size is kept at least 1, so an empty code after stripping still gets a
            ' valid parameter size.
            cmdTemp.Parameters.Append(cmdTemp.CreateParameter("MasterCode", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(strParamCode), 1), strParamCode))

            rsTemp = New ADODB.Recordset
            rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If rsTemp.State = 1 Then rsTemp.Close()
            rsTemp.Open(cmdTemp, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            strFields = ""
            ' When several rows match, the first field of the first row is used. When none match,
            ' the result stays "".
            If rsTemp.RecordCount > 0 Then
                MasterParameterCode2Name = rsTemp.Fields(0).Value
            End If

        Else
            MasterParameterCode2Name = Master_Code
        End If

    End Function

    Public Function CheckGSTRefCode_RefNoExist(ByVal tmpPcode As Long, ByVal tempRCode As String) As Boolean
        Dim strSql As String
        Dim rsTemp As ADODB.Recordset

        ' Only summary rows with itemcode 0 are checked, matching both the numeric party code and
        ' the quote-escaped reference number.
        strSql = "select refno from gstsummary where itemcode=0 and partycode=" & tmpPcode & " and refno='" & Replace(tempRCode, "'", "''") & "'"

        rsTemp = New ADODB.Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTemp.State = 1 Then rsTemp.Close()
        rsTemp.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp.RecordCount > 0 Then
            CheckGSTRefCode_RefNoExist = True
        Else
            CheckGSTRefCode_RefNoExist = False
        End If

    End Function


    Public Function GetFreeQtyExistinVch() As Boolean
        Dim rsTemp As ADODB.Recordset
        Dim strSql As String

        GetFreeQtyExistinVch = False

        ' Scans every tran2 row regardless of voucher, and TOP 1 stops at the first line with a
        ' nonzero v66. Any such line in the table makes the result True.
        strSql = "Select top 1 * from tran2 Where    v66 <> 0 "

        rsTemp = New ADODB.Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTemp.State = 1 Then rsTemp.Close()
        rsTemp.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp.RecordCount > 0 Then
            GetFreeQtyExistinVch = True
        Else
            GetFreeQtyExistinVch = False

        End If

    End Function


    Public Function GetSettlementExistinVch(ByVal SeriesCode As Long) As Boolean
        Dim rsTemp As ADODB.Recordset
        Dim strSql As String


        ' True as soon as any Settlement row carries this series code. All columns are fetched,
        ' but only the row count is used.
        strSql = "Select * from Settlement Where    SeriesCode = " & SeriesCode & " "

        rsTemp = New ADODB.Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTemp.State = 1 Then rsTemp.Close()
        rsTemp.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp.RecordCount > 0 Then
            GetSettlementExistinVch = True
        Else
            GetSettlementExistinVch = False

        End If

    End Function

    ''' <summary>
    ''' MC_Code is passed ByRef but only read here. When no row exists, all six limits come back as
    ''' 0.
    ''' </summary>
    Public Function Get_CriticalLevel(ByVal Item_Code As Long, ByRef MC_Code As Long) As udtItemCriticalLevel
        Dim rsTemp As ADODB.Recordset
        Dim strSql As String

        ' When several rows exist for the item and mccode, ordering by sno ascending picks the one
        ' with the lowest sno.
        strSql = "select top 1  minqty,mindays,maxqty,maxdays,reordqty,reorddays from itemcriticallevel where code=" & Item_Code & " and mccode=" & MC_Code & " order by sno asc"

        rsTemp = New ADODB.Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsTemp.State = 1 Then rsTemp.Close()
        rsTemp.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp.RecordCount > 0 Then
            Get_CriticalLevel.MaxDays = rsTemp.Fields("maxdays").Value
            Get_CriticalLevel.MaxQty = rsTemp.Fields("maxqty").Value
            Get_CriticalLevel.MinDays = rsTemp.Fields("mindays").Value
            Get_CriticalLevel.MinQty = rsTemp.Fields("minqty").Value
            Get_CriticalLevel.ReOrdDays = rsTemp.Fields("reorddays").Value
            Get_CriticalLevel.ReOrdQty = rsTemp.Fields("reordqty").Value
        Else
            Get_CriticalLevel.MaxDays = 0
            Get_CriticalLevel.MaxQty = 0
            Get_CriticalLevel.MinDays = 0
            Get_CriticalLevel.MinQty = 0
            Get_CriticalLevel.ReOrdDays = 0
            Get_CriticalLevel.ReOrdQty = 0
        End If

    End Function


    Public Function CheckTaxDuty(ByVal ActName As String, ByRef P_TaxType As Integer) As Boolean
        Dim strSql As String
        Dim rsAct As ADODB.Recordset

        Dim NewActName As String
        NewActName = Replace(ActName, "'", "''")

        ' Matches an account (mastertype 2) under ParentGrp 118 by exact name. V25 is returned
        ' through P_TaxType, and Code is fetched but unused.
        strSql = "Select V25,Code  from master1   where mastertype=2 and ParentGrp=118 and name ='" & NewActName & "'"

        rsAct = New ADODB.Recordset
        rsAct.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAct.State = 1 Then rsAct.Close()
        rsAct.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            CheckTaxDuty = True
            P_TaxType = rsAct.Fields(0).Value
        Else
            CheckTaxDuty = False
            P_TaxType = 0
        End If


    End Function


    Public Function CheckCurrenctDateExist(ByVal tmpDate As Date) As Boolean
        Dim strSql As String
        Dim rsAct As ADODB.Recordset

        ' The date is embedded as a #...# literal in the default string form of tmpDate. The
        ' result only says whether a CurrencyConver row has that date.
        strSql = "Select [Date]  from CurrencyConver   where [date] = #" & tmpDate & "# "

        rsAct = New ADODB.Recordset
        rsAct.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAct.State = 1 Then rsAct.Close()
        rsAct.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            CheckCurrenctDateExist = True
        Else
            CheckCurrenctDateExist = False
        End If

    End Function


    Public Function IsGStApplicable(ByVal ActCode As Long) As Boolean
        Dim strSql As String
        Dim rsAct As ADODB.Recordset

        ' Looks the account up by code rather than by name and returns its B7 value directly as
        ' the flag. A missing account gives False.
        strSql = "Select B7,Code  from master1   where mastertype=2  and code =" & ActCode & ""

        rsAct = New ADODB.Recordset
        rsAct.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAct.State = 1 Then rsAct.Close()
        rsAct.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            IsGStApplicable = rsAct.Fields(0).Value
        Else
            IsGStApplicable = False
        End If

    End Function



    ''' <summary>
    ''' Reads GST details for an account by name, then uses its tax category code for a second
    ''' lookup of the rates. ByRef outputs are only written when found, so callers keep their own
    ''' values for anything not set.
    ''' </summary>
    Public Function IsGStApplicableDET(ByVal ActName As String, ByRef RCmApplicable As Boolean, ByRef ITC As String, ByRef HSN As String, ByRef TaxCat As Long, ByRef IGSt As Double, ByRef CGST As Double, ByRef SGST As Double) As Boolean
        Dim strSql As String
        Dim rsAct As ADODB.Recordset
        Dim rsTemp As ADODB.Recordset
        Dim tempVal As Object

        Dim NewActName As String
        NewActName = Replace(ActName, "'", "''")

        strSql = "Select B7,B8,V29,V30,T50  from master1   where mastertype=2 and name ='" & NewActName & "'"

        rsAct = New ADODB.Recordset
        rsAct.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAct.State = 1 Then rsAct.Close()
        rsAct.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAct.RecordCount > 0 Then
            ' The fields map by position: B7 is the return flag, B8 is RCmApplicable, V29 is the
            ' ITC code, V30 is TaxCat and T50 is HSN.
            IsGStApplicableDET = rsAct.Fields(0).Value
            RCmApplicable = rsAct.Fields(1).Value
            tempVal = rsAct.Fields(2).Value
            ' V29 values 0 to 3 map to the four ITC labels. Any other value leaves ITC as the
            ' caller passed it.
            If tempVal = 0 Then
                ITC = "Input Goods"
            ElseIf tempVal = 1 Then
                ITC = "Input Services"
            ElseIf tempVal = 2 Then
                ITC = "Capital Goods"
            ElseIf tempVal = 3 Then
                ITC = "None"
            End If
            TaxCat = rsAct.Fields(3).Value
            HSN = rsAct.Fields(4).Value


            rsTemp = New ADODB.Recordset
            rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            ' The category row (MasterType 25) holds the rates in V2, V3 and V4, read as IGST,
            ' CGST and SGST. If the category is missing, the three rate arguments are left
            ' untouched.
            rsTemp.Open("Select V2,V3,V4 From Master1 Where MasterType=25 and Code=" & TaxCat, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                IGSt = rsTemp.Fields(0).Value
                CGST = rsTemp.Fields(1).Value
                SGST = rsTemp.Fields(2).Value
            End If

        Else
            ' Only the flag and RCmApplicable are reset. ITC, HSN, TaxCat and the rates keep their
            ' incoming values.
            IsGStApplicableDET = False
            RCmApplicable = False
        End If

    End Function


    Public Function GetSecondLineAccount2(ByVal MasterVchType As Integer, ByVal MasterCode As Integer) As String
        Dim rsAcCode As ADODB.Recordset
        Dim strSql As String

        GetSecondLineAccount2 = ""

        strSql = ""

        ' Voucher types 14 and 18 take the contra line with a negative V3. Every other type takes
        ' the line with a positive V3.
        If MasterVchType = 14 Or MasterVchType = 18 Then
            ' The inner MAX subquery always yields exactly one row, even when the type and account
            ' have no vouchers. In that case MvCode is NULL, DAct is NULL, and the function
            ' returns "".
            strSql = "Select    mvcode ,(Select Top 1 T2.MasterCode1  From Tran2 as T2  Where T2.Vchcode=MVCode and T2.V3<0)as DAct    from   " & _
                    "(Select   Max(Vchcode ) as MvCode  from tran2 where [VchType] = " & MasterVchType & "   and MasterCode1=" & MasterCode & ") as Rpt"
        Else
            strSql = "Select    mvcode,(Select Top 1 T2.MasterCode1  From Tran2 as T2  Where T2.Vchcode=MVCode and T2.V3>0)as DAct    from   " & _
                    "(Select   Max(Vchcode ) as MvCode  from tran2 where [VchType] = " & MasterVchType & "   and MasterCode1=" & MasterCode & ") as Rpt"

        End If

        rsAcCode = New ADODB.Recordset
        rsAcCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAcCode.State = 1 Then rsAcCode.Close()
        rsAcCode.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAcCode.RecordCount > 0 Then
            ' DAct is the other account on the latest voucher of this type that contains
            ' MasterCode; its code is turned into a name through MasterCode2Name.
            If Not IsDBNull(rsAcCode.Fields(1).Value) Then
                GetSecondLineAccount2 = MasterCode2Name(CLng(rsAcCode.Fields(1).Value))
            Else
                GetSecondLineAccount2 = ""
            End If
        End If
    End Function


    Public Function GetLongNarration3(ByVal VchType As Integer, ByVal Dc As String) As String
        Dim rsAcCode As ADODB.Recordset
        Dim strSql As String

        GetLongNarration3 = ""

        ' "D" selects lines with V5=1, and any other value selects V5=2. Only non-empty T1 values
        ' qualify, taken from the highest VchCode.
        If Dc = "D" Then
            strSql = "Select  Top 1 T1 from Tran2 Where VchType=" & VchType & " and V5=1 and len(T1)>0 Order By VchCode Desc"
        Else
            strSql = "Select  Top 1 T1 from Tran2 Where VchType=" & VchType & " and V5=2 and len(T1)>0 Order By VchCode Desc"
        End If

        rsAcCode = New ADODB.Recordset
        rsAcCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rsAcCode.State = 1 Then rsAcCode.Close()
        rsAcCode.Open(strSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAcCode.RecordCount > 0 Then
            GetLongNarration3 = rsAcCode.Fields("T1").Value
        Else
            ' With Option Strict Off, the integer 0 is converted to the string "0" here, so a
            ' missing narration returns "0" rather than "".
            GetLongNarration3 = 0
        End If
    End Function

    Public Function GetLastSavedAct(ByVal VchType As Integer, ByVal Dc As Char) As Long
        Dim StrSql As String
        Dim rsAcCode As ADODB.Recordset
        rsAcCode = New ADODB.Recordset
        rsAcCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        GetLastSavedAct = 0
        StrSql = ""

        ' As in GetLongNarration3, "D" maps to V5=1 and every other character to V5=2. The result
        ' is the account on the line with the highest VchCode, or 0 when none exists.
        If CStr(Dc) = "D" Then
            StrSql = "Select  Top 1 MasterCode1 from Tran2 Where VchType=" & VchType & " and V5=1 Order By VchCode Desc"
        Else
            StrSql = "Select  Top 1 MasterCode1 from Tran2 Where VchType=" & VchType & " and V5=2 Order By VchCode Desc"
        End If
        If rsAcCode.State = 1 Then rsAcCode.Close()
        rsAcCode.Open(StrSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAcCode.RecordCount > 0 Then
            GetLastSavedAct = rsAcCode.Fields(0).Value
        Else
            GetLastSavedAct = 0
        End If
    End Function

    Public Function MasterSeriesIDName2Code2(ByVal MasterName As String, ByVal MasterType As Integer) As Long
        Dim rsTemp1 As ADODB.Recordset
        Dim StrSql As String

        Dim arrSeries() As String

        MasterSeriesIDName2Code2 = 0
        If MasterName = "" Then Exit Function

        ' The name must split into at least three "Æ"-separated parts. Part 2 is matched to Name
        ' and part 1 to Alias, and part 0 is ignored. For example, "xÆALIASÆNAME" looks up Name
        ' "NAME" with Alias "ALIAS".
        arrSeries = Split(MasterName, "Æ")

        rsTemp1 = New ADODB.Recordset
        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        StrSql = "Select Code  from master1 where ([Name] = '" & Replace(arrSeries(2), "'", "''") & "' and [Alias] = '" & Replace(arrSeries(1), "'", "''") & "') and Mastertype = " & MasterType

        If rsTemp1.State = 1 Then rsTemp1.Close()
        rsTemp1.Open(StrSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' If several masters share that name and alias, the first returned row's code is used. If
        ' none match, the result stays 0.
        If rsTemp1.RecordCount > 0 Then
            MasterSeriesIDName2Code2 = rsTemp1.Fields(0).Value
        End If
    End Function

    Public Function MasterSeriesIDName2Code(ByVal MasterName As String, ByVal MasterType As Integer) As Long
        Dim rsTemp1 As ADODB.Recordset
        Dim StrSql As String
        Dim arrSeries() As String
        Dim Str1 As String
        Dim i As Integer

        MasterSeriesIDName2Code = 0
        If MasterName = "" Then Exit Function

        ' Everything before the first hyphen is treated as the alias. The rest, hyphens included,
        ' is treated as the name.
        arrSeries = Split(MasterName, "-")

        rsTemp1 = New ADODB.Recordset
        Str1 = ""
        ' Rejoins parts 1 onward with a trailing hyphen, which is then trimmed below. For example,
        ' "A-B-C" gives Str1 "B-C-", then the name "B-C" and the alias "A".
        For i = 1 To UBound(arrSeries)
            Str1 = Str1 & arrSeries(i) & "-"
        Next

        rsTemp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Math.Max keeps the length at or above 0 when there is no hyphen. For example, "ABC"
        ' leaves Str1 empty, so the query looks for an empty Name with Alias "ABC".
        StrSql = "Select Code  from master1 where ([Name] = '" & Replace(Mid(Str1, 1, Math.Max(Str1.Length - 1, 0)), "'", "''") & "' and [Alias] = '" & Replace(arrSeries(0), "'", "''") & "') and Mastertype = " & MasterType

        If rsTemp1.State = 1 Then rsTemp1.Close()
        rsTemp1.Open(StrSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        If rsTemp1.RecordCount > 0 Then
            MasterSeriesIDName2Code = rsTemp1.Fields(0).Value
        End If
    End Function

End Class
