' Builds a stock listing of barcoded items into the temporary PST table. barCode_onEnterPST reads
' its choices from fixed positions in the ReportFilters list and from the inventory settings in
' AppGlobals. It then builds one grouped SQL query over itemparameterdetails joined to master1,
' with a row per item, barcode and enabled parameter values, plus correlated subqueries that pick
' a MRP and sale prices for each group. It empties PST, walks the result while advancing the
' progress bar, keeps rows by the sign of their main quantity according to type, and inserts each
' kept row into PST. QuoteColumnName brackets the caller-chosen name column so it can sit in both
' the select and group by clauses.
Imports GALRAZO
''' <summary>
''' Holds the PST barcode report routine and its column-quoting helper; the progress position is
''' kept in ProgressCounter, which the routine resets to 1 on each run.
''' </summary>
Public Class ParameterRepModule

#Region "PSTBarcodePending"
    ''' <summary>
    ''' ReportFilters is read by index (0 to 21) and its string values are compared literally, so
    ''' callers must fill every position used here in the same order. type picks which rows reach
    ''' PST: 1 keeps positive main quantities, 2 negative ones, 3 any row with a nonzero quantity.
    ''' The routine's output is the contents of PST, not a return value.
    ''' </summary>
    Function barCode_onEnterPST(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef ReportFilters As ArrayList, ByRef SelectedMaster() As String, _
                                   ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByVal type As Integer)
        PrgressBar.Visible = True
        Dim DifferQty As Double
        Dim Bcn As String
        Dim MainQty As Double
        Dim MRP As Double
        Dim RecType As Boolean, SP1 As Double, SP2 As Double, SP3 As Double
        Dim MC As Boolean
        Dim Bin As Boolean
        ' NOP through NOP11 switch on the Para1 through Para12 columns in turn; NOP is Para1, NOP1
        ' is Para2, and so on up to NOP11 for Para12.
        Dim NOP As Boolean, NOP1 As Boolean
        Dim NOP2 As Boolean, NOP3 As Boolean, NOP4 As Boolean, NOP5 As Boolean
        Dim NOP6 As Boolean, NOP7 As Boolean, NOP8 As Boolean, NOP9 As Boolean
        Dim NOP10 As Boolean, NOP11 As Boolean, Lot As Boolean
        Dim Mrp1 As Boolean, SalPrice1 As Boolean, SalPrice2 As Boolean
        Dim SalPrice3 As Boolean
        Dim ItemGrpName As String
        Dim AltQty As Double, SubQty As Double
        Dim s As Double
        Dim StrExc As String, StrEx As String
        Dim SuppName As String
        Dim MasterCode1 As Long
        Dim ItemCode As Long, BinCode As Long
        Dim MainUnit As Double, AltUnit As Double, SUbUnit As Double
        Dim Si As Boolean, SZ As Boolean
        Dim strSQLQuery As String

        ' Ordered column/value pairs for one PST insert; the same order is used for the column
        ' list and the value list, which keeps the two aligned.
        Dim VGP_ItemSearch As List(Of SqlFormatter.StringPair)

        ' Para11 through Para121 hold the values of columns Para1 through Para12 (Para11 is Para1,
        ' Para21 is Para2, Para121 is Para12), not columns 11 and up.
        Dim Para11 As String
        Dim Para21 As String
        Dim Para31 As String
        Dim Para41 As String
        Dim Para51 As String

        Dim Para61 As String
        Dim Para71 As String
        Dim Para81 As String
        Dim Para91 As String
        Dim Para101 As String
        Dim Para111 As String
        Dim Para121 As String

        Dim ItemDes1 As String
        Dim LotNo1 As String
        Dim BinDes1 As String
        Dim SuppName1 As String
        Dim MasterName1 As String

        Dim Alt As Boolean, Main As Boolean

        Dim SubU As Boolean, Surplus As Boolean

        Dim rsList As New ADODB.Recordset

        Main = False : Alt = False : SubU = False : Surplus = False
        ' Index 11 picks the unit mode. "All" turns on every unit regardless of settings, while
        ' "Both" turns on the alternate and sub units only when the inventory settings enable
        ' them; index 13 = "Y" sets Surplus in every mode.
        If ReportFilters.Item(11) = "All" Then
            Main = True
            Alt = True : SubU = True
            If ReportFilters.Item(13) = "Y" Then Surplus = True
        ElseIf ReportFilters.Item(11) = "Both" Then
            Main = True
            If AppGlobals.InventorySettings.AltUnit = True Then Alt = True
            If AppGlobals.InventorySettings.SubUnit = True Then SubU = True
            If ReportFilters.Item(13) = "Y" Then Surplus = True
        ElseIf ReportFilters.Item(11) = "Main" Then
            Main = True
            If ReportFilters.Item(13) = "Y" Then Surplus = True
        ElseIf ReportFilters.Item(11) = "Alternate" Then
            Alt = True
            If ReportFilters.Item(13) = "Y" Then Surplus = True
        ElseIf ReportFilters.Item(11) = "Sub" Then
            SubU = True
            If ReportFilters.Item(13) = "Y" Then Surplus = True
        End If

        ' Indexes 18, 19, 21 and 16 ask for master code, bin, supplier and lot breakdowns; lot
        ' also needs lot numbers to be maintained in the inventory settings.
        If ReportFilters.Item(18) = "Y" Then MC = True
        If ReportFilters.Item(19) = "Y" Then Bin = True
        If ReportFilters.Item(21) = "Y" Then RecType = True
        If ReportFilters.Item(16) = "Y" And AppGlobals.InventorySettings.udtInvParameterDet.MaintainLotNumber = True Then Lot = True
        ' MRP and sale-price columns depend only on the inventory settings, not on the report
        ' filters.
        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainMRP = True Then Mrp1 = True
        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainSalesPrice = True Then
            ' NumberofPriceFld enables the first N sale-price fields, e.g. 2 turns on SP1 and SP2
            ' only; any value other than 1, 2 or 3 turns on none.
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofPriceFld = 1 Then
                SalPrice1 = True
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofPriceFld = 2 Then
                SalPrice1 = True : SalPrice2 = True
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofPriceFld = 3 Then
                SalPrice1 = True : SalPrice2 = True : SalPrice3 = True
            End If
        End If
        ' NumberofParameter N turns on the first N parameter flags, e.g. 3 sets NOP, NOP1 and NOP2
        ' so Para1 to Para3 are selected, grouped and matched; a value outside 1 to 12 turns on
        ' none.
        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
            NOP = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
            NOP = True : NOP1 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
            NOP = True : NOP1 = True : NOP2 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 6 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 7 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 8 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True : NOP7 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 9 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True : NOP7 = True : NOP8 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 10 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True : NOP7 = True : NOP8 = True : NOP9 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 11 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True : NOP7 = True : NOP8 = True : NOP9 = True : NOP10 = True
        ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 12 Then
            NOP = True : NOP1 = True : NOP2 = True : NOP3 = True : NOP4 = True : NOP5 = True : NOP6 = True : NOP7 = True : NOP8 = True : NOP9 = True : NOP10 = True : NOP11 = True
        End If

        ' These four flags are cleared here regardless of the filters above, so the supplier,
        ' master-code, bin and lot columns, their group by entries and their subquery matches are
        ' not added by the code below.
        RecType = False
        Bin = False
        Lot = False
        MC = False
        strSQLQuery = ""

        ' Index 10 names the master1 column shown as the item name; it is bracket-quoted and must
        ' appear identically in the group by built at the end.
        strSQLQuery = strSQLQuery + " Select ItemCode , m." & QuoteColumnName(CStr(ReportFilters.Item(10))) & ",   m.parentgrp  as parentgrpName "

        ' master1 columns v1, v4 and v8 are read per row as the main, alternate and sub unit
        ' codes.
        strSQLQuery = strSQLQuery & " , m.v1  as mutcode, m.v4 as autcode  , m.v8 as sutcode "


        ' Each optional column added in this block needs the matching group by entry added further
        ' down, or the grouped query would not be valid.
        If RecType = True Then
            strSQLQuery = strSQLQuery & " ,(select top 1 name from master1 as m where m.code=i.supplier)as suppliername "
        End If
        If MC = True Then
            strSQLQuery = strSQLQuery & ",MasterCode1,(select m1.name from master1 as m1 where m1.code=i.MasterCode1) as McName "
        End If
        If Bin = True Then
            strSQLQuery = strSQLQuery & ",BinCode,(select m1.name from master1 as m1 where m1.code=i.BinCode) as BinName "
        End If
        ' Para1 to Para12 become part of both the select list and the group key, so each distinct
        ' parameter combination of an item and barcode gets its own row.
        If NOP = True Then
            strSQLQuery = strSQLQuery & ",Para1"
        End If
        If NOP1 = True Then
            strSQLQuery = strSQLQuery & ",Para2"
        End If
        If NOP2 = True Then
            strSQLQuery = strSQLQuery & ",Para3"
        End If
        If NOP3 = True Then
            strSQLQuery = strSQLQuery & ",Para4"
        End If
        If NOP4 = True Then
            strSQLQuery = strSQLQuery & ",Para5"
        End If
        If NOP5 = True Then
            strSQLQuery = strSQLQuery & ",Para6"
        End If
        If NOP6 = True Then
            strSQLQuery = strSQLQuery & ",Para7"
        End If
        If NOP7 = True Then
            strSQLQuery = strSQLQuery & ",Para8"
        End If
        If NOP8 = True Then
            strSQLQuery = strSQLQuery & ",Para9"
        End If
        If NOP9 = True Then
            strSQLQuery = strSQLQuery & ",Para10"
        End If
        If NOP10 = True Then
            strSQLQuery = strSQLQuery & ",Para11"
        End If
        If NOP11 = True Then
            strSQLQuery = strSQLQuery & ",Para12"
        End If
        If Lot = True Then
            strSQLQuery = strSQLQuery & ",LotNo"
        End If
        ' The barcode is always selected and always grouped, making it part of every row's key.
        strSQLQuery = strSQLQuery & ",bcn"

        If Mrp1 = True Then


            ' Correlated subquery for one MRP per result row: it is limited to the same item,
            ' barcode and every enabled parameter value, to vchtype 0, 2, 4, 6 or 8, and to
            ' rectype other than 16.
            strSQLQuery = strSQLQuery & ",(select top 1 MRP  from itemparameterdetails as IP1 where  IP1.vchtype in (0,2,4,6,8) and IP1.itemcode=i.ItemCode and IP1.rectype<>16 "

            ' These matches must use the same NOP flags as the main select so the price comes from
            ' rows of the same parameter combination as the outer group.
            If NOP = True Then
                strSQLQuery = strSQLQuery & " and IP1.para1 = i.para1 "
            End If
            If NOP1 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para2 = i.para2 "
            End If
            If NOP2 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para3 = i.para3 "
            End If
            If NOP3 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para4 = i.para4 "
            End If
            If NOP4 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para5 = i.para5  "
            End If
            If NOP5 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para6 = i.para6  "
            End If
            If NOP6 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para7 = i.para7  "
            End If
            If NOP7 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para8 = i.para8  "
            End If
            If NOP8 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para9 = i.para9  "
            End If
            If NOP9 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para10 = i.para10  "
            End If
            If NOP10 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para11 = i.para11  "
            End If
            If NOP11 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para12 = i.para12  "
            End If
            If MC = True Then
                strSQLQuery = strSQLQuery & " and IP1.mastercode1=i.mastercode1 "
            End If
            ' Matching on bcn ties the price to the barcode of the outer row, not just the item.
            strSQLQuery = strSQLQuery & " and IP1.bcn=i.bcn "

            ' The subquery uses the same date cut-off as the main query, so no price dated after
            ' the report date is chosen.
            If ReportFilters.Item(20) = "Closing Bal." Then
                strSQLQuery = strSQLQuery & " and IP1.vchdate<= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & ""
            Else
                strSQLQuery = strSQLQuery & " and (IP1.vchdate <" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " or (IP1.vchdate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " and IP1.vchtype=0))"
            End If
            ' Grouping by MRP and date collapses repeats, and ordering by date ascending then MRP
            ' descending makes top 1 the highest MRP on the earliest date. Example: (1 Jan, 50),
            ' (1 Jan, 55), (10 Feb, 60) yields 55.
            strSQLQuery = strSQLQuery + " group by MRP,vchdate  order by vchdate,MRP desc) as MRP"
        End If

        ' Same lookup as the MRP subquery, applied to saleprice1 and returned as SP1; the
        ' parameter, barcode and date conditions must stay in step with the MRP version.
        If SalPrice1 = True Then
            strSQLQuery = strSQLQuery & ",(select top 1 saleprice1  from itemparameterdetails as IP1 where  IP1.vchtype in (0,2,4,6,8) and IP1.itemcode=i.ItemCode and IP1.rectype<>16 "

            If NOP = True Then
                strSQLQuery = strSQLQuery & " and IP1.para1 = i.para1 "
            End If
            If NOP1 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para2 = i.para2 "
            End If
            If NOP2 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para3 = i.para3 "
            End If
            If NOP3 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para4 = i.para4 "
            End If
            If NOP4 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para5 = i.para5  "
            End If
            If NOP5 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para6 = i.para6  "
            End If
            If NOP6 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para7 = i.para7  "
            End If
            If NOP7 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para8 = i.para8  "
            End If
            If NOP8 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para9 = i.para9  "
            End If
            If NOP9 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para10 = i.para10  "
            End If
            If NOP10 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para11 = i.para11  "
            End If
            If NOP11 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para12 = i.para12  "
            End If
            If MC = True Then
                strSQLQuery = strSQLQuery & " and IP1.mastercode1=i.mastercode1 "
            End If
            strSQLQuery = strSQLQuery & " and IP1.bcn=i.bcn "

            If ReportFilters.Item(20) = "Closing Bal." Then
                strSQLQuery = strSQLQuery & " and IP1.vchdate<= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & ""
            Else

                strSQLQuery = strSQLQuery & " and (IP1.vchdate <" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " or (IP1.vchdate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " and IP1.vchtype=0))"
            End If
            strSQLQuery = strSQLQuery + " group by saleprice1,vchdate  order by vchdate,saleprice1 desc) as SP1"
        End If

        ' Same lookup for saleprice2, returned as SP2 and only added when at least two price
        ' fields are maintained.
        If SalPrice2 = True Then
            strSQLQuery = strSQLQuery & ",(select top 1 saleprice2  from itemparameterdetails as IP1 where  IP1.vchtype in (0,2,4,6,8) and IP1.itemcode=i.ItemCode and IP1.rectype<>16 "

            If NOP = True Then
                strSQLQuery = strSQLQuery & " and IP1.para1 = i.para1 "
            End If
            If NOP1 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para2 = i.para2 "
            End If
            If NOP2 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para3 = i.para3 "
            End If
            If NOP3 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para4 = i.para4 "
            End If
            If NOP4 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para5 = i.para5  "
            End If
            If NOP5 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para6 = i.para6  "
            End If
            If NOP6 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para7 = i.para7  "
            End If
            If NOP7 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para8 = i.para8  "
            End If
            If NOP8 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para9 = i.para9  "
            End If
            If NOP9 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para10 = i.para10  "
            End If
            If NOP10 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para11 = i.para11  "
            End If
            If NOP11 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para12 = i.para12  "
            End If
            If MC = True Then
                strSQLQuery = strSQLQuery & " and IP1.mastercode1=i.mastercode1 "
            End If
            strSQLQuery = strSQLQuery & " and IP1.bcn=i.bcn "

            If ReportFilters.Item(20) = "Closing Bal." Then
                strSQLQuery = strSQLQuery & " and IP1.vchdate<= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & ""
            Else
                strSQLQuery = strSQLQuery & " and (IP1.vchdate <" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " or (IP1.vchdate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " and IP1.vchtype=0))"
            End If
            strSQLQuery = strSQLQuery + " group by saleprice2,vchdate  order by vchdate,saleprice2 desc) as SP2"
        End If
        ' Same lookup for saleprice3, returned as SP3 and only added when three price fields are
        ' maintained.
        If SalPrice3 = True Then
            strSQLQuery = strSQLQuery & ",(select top 1 saleprice3  from itemparameterdetails as IP1 where  IP1.vchtype in (0,2,4,6,8) and IP1.itemcode= i.ItemCode and IP1.rectype<>16 "

            If NOP = True Then
                strSQLQuery = strSQLQuery & " and IP1.para1 = i.para1 "
            End If
            If NOP1 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para2 = i.para2 "
            End If
            If NOP2 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para3 = i.para3 "
            End If
            If NOP3 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para4 = i.para4 "
            End If
            If NOP4 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para5 = i.para5  "
            End If
            If NOP5 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para6 = i.para6  "
            End If
            If NOP6 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para7 = i.para7  "
            End If
            If NOP7 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para8 = i.para8  "
            End If
            If NOP8 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para9 = i.para9  "
            End If
            If NOP9 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para10 = i.para10  "
            End If
            If NOP10 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para11 = i.para11  "
            End If
            If NOP11 = True Then
                strSQLQuery = strSQLQuery & " And IP1.para12 = i.para12  "
            End If
            If MC = True Then
                strSQLQuery = strSQLQuery & " and IP1.mastercode1=i.mastercode1 "
            End If
            strSQLQuery = strSQLQuery & " and IP1.bcn=i.bcn "

            If ReportFilters.Item(20) = "Closing Bal." Then
                strSQLQuery = strSQLQuery & " and IP1.vchdate<= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & ""
            Else

                strSQLQuery = strSQLQuery & " and (IP1.vchdate <" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " or (IP1.vchdate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " and IP1.vchtype=0))"
            End If
            strSQLQuery = strSQLQuery + " group by saleprice3,vchdate  order by vchdate,saleprice3 desc) as SP3"
        End If


        ' Quantities and the v5 amount are summed over each group, so a row's quantities are the
        ' net of all matching item movements up to the cut-off date.
        strSQLQuery = strSQLQuery & ",sum(MainQty) as mqty,sum(AltQty) as aqty,sum(SubQty) as sqty,sum(i.v5) as Amt "

        ' The left join keeps movement rows even when no master1 row matches, in which case the
        ' name, unit codes and parent group come back as NULL and are left at their reset values.
        strSQLQuery = strSQLQuery & " from itemparameterdetails as i  "
        strSQLQuery = strSQLQuery & " left join master1 as m on m.code = i.itemcode "

        ' Rows with an empty barcode are dropped; a NULL bcn is dropped too, since a comparison
        ' with NULL is not true in SQL.
        strSQLQuery = strSQLQuery & " where  bcn  <> '' "
        ' StockValuationReport.DefaultText is inserted verbatim, so it has to be a complete SQL
        ' condition.
        strSQLQuery = strSQLQuery & " and  " & StockValuationReport.DefaultText & " "


        ' Excludes every voucher code that tran1 lists with adjrectype 25 or 8 and vchtype 9 or 2,
        ' or with one of the listed series codes; since AND binds before OR, the series-code test
        ' stands on its own.
        strSQLQuery = strSQLQuery + " and vchcode not in(select vchcode from tran1 where adjrectype in(" & 25 & "," & 8 & ") and vchtype in(" & 9 & "," & 2 & ")  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) "
        ' The closing bracket ends the NOT IN subquery opened on the previous line.
        strSQLQuery = strSQLQuery + ") and rectype<>16 "
        ' Index 9 is the report date. "Closing Bal." counts everything up to and including that
        ' day; otherwise that day counts only for vchtype 0. Example: a vchtype 4 voucher dated on
        ' the report date is included for "Closing Bal." but excluded in the other mode.
        If ReportFilters.Item(20) = "Closing Bal." Then
            strSQLQuery = strSQLQuery + " and vchdate<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & " "
        Else
            strSQLQuery = strSQLQuery + " and (vchdate <" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & ""
            strSQLQuery = strSQLQuery + " or (vchdate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(9)), 0, False) & "  and vchtype=0))"
        End If

        ' Index 0 chooses the item filter: a group (with values from index 1), one named item or a
        ' category (index 2), or a preselected code list. The trailing -1 keeps the IN list valid
        ' when the helper returns nothing.
        If ReportFilters.Item(0) = "GROUP" Then strSQLQuery = strSQLQuery + " and  m.parentgrp in (" & StockValuationReport.strGetGroupString(CStr(ReportFilters.Item(1))) & "-1)"
        If ReportFilters.Item(0) = "ONE" Then strSQLQuery = strSQLQuery + " and i.itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ""
        ' TempSelectedItem is inserted verbatim as a comma-separated code list.
        If ReportFilters.Item(0) = "SELECTED" Then strSQLQuery = strSQLQuery + " and i.itemcode in ( " + StockValuationReport.ReportOptions.TempSelectedItem + ") "
        If ReportFilters.Item(0) = "CATEGORY" Then strSQLQuery = strSQLQuery + " and i.itemcode in (select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & "))"

        ' Index 3 chooses the master-code filter, reading its value from index 4 (group) or 5
        ' (one), or using the preselected list TempSelectedMC.
        If ReportFilters.Item(3) = "GROUP" Then strSQLQuery = strSQLQuery + " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & StockValuationReport.strGetMasterString(CStr(ReportFilters.Item(4))) & "-1))"
        If ReportFilters.Item(3) = "ONE" Then strSQLQuery = strSQLQuery + " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & ""
        If ReportFilters.Item(3) = "SELECTED" Then strSQLQuery = strSQLQuery + " and mastercode1 in (" & StockValuationReport.ReportOptions.TempSelectedMC & ")"

        ' Bin filters only apply when bins are enabled in the inventory settings; index 6 picks
        ' the mode and "ALL" adds no condition.
        If AppGlobals.InventorySettings.EnableBin = True Then

            If ReportFilters.Item(6) = "ALL" Then
                strSQLQuery = strSQLQuery + ""
            End If

            ' "Under MC" filters on the master code named at index 7; "ONE" filters on the bin
            ' named at index 8.
            If ReportFilters.Item(6) = "Under MC" Then
                strSQLQuery = strSQLQuery + " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(7), 11, 0) & " "
            End If
            If ReportFilters.Item(6) = "ONE" Then
                strSQLQuery = strSQLQuery + " and Bincode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(8), 130, 0) & " "
            End If
        End If

        ' The group key must list every non-aggregated select column in step with the flags above:
        ' the name column, unit codes, parent group, each enabled Para column and bcn.
        strSQLQuery = strSQLQuery & " group by ItemCode , m." & QuoteColumnName(CStr(ReportFilters.Item(10))) & " , m.v1 , m.v4 , m.v8, m.parentgrp "

        If RecType = True Then strSQLQuery = strSQLQuery & ",supplier"
        If MC = True Then strSQLQuery = strSQLQuery & ",MasterCode1"
        If Bin = True Then strSQLQuery = strSQLQuery & ",BinCode"
        If NOP = True Then strSQLQuery = strSQLQuery & ",Para1"
        If NOP1 = True Then strSQLQuery = strSQLQuery & ",Para2"
        If NOP2 = True Then strSQLQuery = strSQLQuery & ",Para3"
        If NOP3 = True Then strSQLQuery = strSQLQuery & ",Para4"
        If NOP4 = True Then strSQLQuery = strSQLQuery & ",Para5"
        If NOP5 = True Then strSQLQuery = strSQLQuery & ",Para6"
        If NOP6 = True Then strSQLQuery = strSQLQuery & ",Para7"
        If NOP7 = True Then strSQLQuery = strSQLQuery & ",Para8"
        If NOP8 = True Then strSQLQuery = strSQLQuery & ",Para9"
        If NOP9 = True Then strSQLQuery = strSQLQuery & ",Para10"
        If NOP10 = True Then strSQLQuery = strSQLQuery & ",Para11"
        If NOP11 = True Then strSQLQuery = strSQLQuery & ",Para12"
        If Lot = True Then strSQLQuery = strSQLQuery & ",LotNo "
        strSQLQuery = strSQLQuery & ",bcn"

        ' Runs the assembled query; the recordset then has one row per item, barcode and parameter
        ' combination.
        rsList = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSQLQuery, 1)

        SuppName = "" : ItemDes1 = "" : ItemGrpName = "" : MasterName1 = "" : BinDes1 = "" : LotNo1 = ""
        Para11 = "" : Para21 = "" : Para31 = "" : Para41 = "" : Para51 = ""
        Para61 = "" : Para71 = "" : Para81 = "" : Para91 = "" : Para101 = "" : Para111 = "" : Para121 = ""
        StrExc = "" : StrEx = "" : SuppName1 = ""
        MainUnit = 0 : AltUnit = 0 : SUbUnit = 0
        Bcn = "" : MainQty = 0 : AltQty = 0 : SubQty = 0 : DifferQty = 0
        MRP = 0 : SP1 = 0 : SP2 = 0 : SP3 = 0
        ItemCode = 0 : MasterCode1 = 0 : BinCode = 0

        ProgressCounter = 1
        s = 0
        ' PST is emptied before the loop, so it holds only this run's rows, and stays empty when
        ' the query returns nothing.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from PST", 1)

        ' The loop only runs when the recordset reports a positive row count.
        If rsList.RecordCount > 0 Then
            Do While Not rsList.EOF
                ' Progress is this row's position as a percentage of the reported row count.
                ' Example: with 3 rows the bar shows 33, 67 and 100, since the counter starts at
                ' 1.
                PrgressBar.Value = CInt(ProgressCounter / rsList.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1

                ' Every per-row value is reset first, so a NULL field leaves its default instead
                ' of the previous row's value.
                SuppName = "" : ItemDes1 = "" : ItemGrpName = "" : MasterName1 = "" : BinDes1 = "" : LotNo1 = ""
                Para11 = "" : Para21 = "" : Para31 = "" : Para41 = "" : Para51 = ""
                Para61 = "" : Para71 = "" : Para81 = "" : Para91 = "" : Para101 = "" : Para111 = "" : Para121 = ""
                StrExc = "" : StrEx = "" : SuppName1 = ""
                MainUnit = 0 : AltUnit = 0 : SUbUnit = 0
                Bcn = "" : MainQty = 0 : AltQty = 0 : SubQty = 0 : DifferQty = 0
                MRP = 0 : SP1 = 0 : SP2 = 0 : SP3 = 0
                ItemCode = 0 : MasterCode1 = 0 : BinCode = 0

                If RecType = True Then
                    If IsDBNull(rsList.Fields("suppliername").Value) = False Then
                        SuppName = rsList.Fields("suppliername").Value
                    End If
                End If

                If IsDBNull(rsList.Fields("parentgrpName").Value) = False Then
                    ItemGrpName = rsList.Fields("parentgrpName").Value
                End If

                ' The master code is taken from the filter, not from the row. GROUP uses index 4
                ' and ONE uses index 5, each with its own type argument; ALL uses 201, and
                ' SELECTED leaves it at 0.
                If ReportFilters.Item(3) = "GROUP" Then
                    MasterCode1 = AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 10, 0)
                End If
                If ReportFilters.Item(3) = "ONE" Then
                    MasterCode1 = AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0)
                End If
                If ReportFilters.Item(3) = "ALL" Then
                    MasterCode1 = 201
                End If

                ' Optional columns are read only when the matching flag is on, because the
                ' recordset only holds the columns the query selected.
                If Bin = True Then
                    If IsDBNull(rsList.Fields("BinName").Value) = False Then BinDes1 = rsList.Fields("BinName").Value
                    If IsDBNull(rsList.Fields("bincode").Value) = False Then BinCode = rsList.Fields("bincode").Value
                End If

                If Lot = True Then
                    If IsDBNull(rsList.Fields("LotNo").Value) = False Then LotNo1 = rsList.Fields("LotNo").Value
                End If
                If NOP = True Then
                    If IsDBNull(rsList.Fields("Para1").Value) = False Then
                        Para11 = rsList.Fields("Para1").Value
                    End If
                End If
                If NOP1 = True Then
                    If IsDBNull(rsList.Fields("Para2").Value) = False Then
                        Para21 = rsList.Fields("Para2").Value
                    End If
                End If
                If NOP2 = True Then
                    If IsDBNull(rsList.Fields("Para3").Value) = False Then
                        Para31 = rsList.Fields("Para3").Value
                    End If
                End If
                If NOP3 = True Then
                    If IsDBNull(rsList.Fields("Para4").Value) = False Then
                        Para41 = rsList.Fields("Para4").Value
                    End If
                End If
                If NOP4 = True Then
                    If IsDBNull(rsList.Fields("Para5").Value) = False Then
                        Para51 = rsList.Fields("Para5").Value
                    End If
                End If
                If NOP5 = True Then
                    If IsDBNull(rsList.Fields("Para6").Value) = False Then
                        Para61 = rsList.Fields("Para6").Value
                    End If
                End If
                If NOP6 = True Then
                    If IsDBNull(rsList.Fields("Para7").Value) = False Then
                        Para71 = rsList.Fields("Para7").Value
                    End If
                End If
                If NOP7 = True Then
                    If IsDBNull(rsList.Fields("Para8").Value) = False Then
                        Para81 = rsList.Fields("Para8").Value
                    End If
                End If
                If NOP8 = True Then
                    If IsDBNull(rsList.Fields("Para9").Value) = False Then
                        Para91 = rsList.Fields("Para9").Value
                    End If
                End If
                If NOP9 = True Then
                    If IsDBNull(rsList.Fields("Para10").Value) = False Then
                        Para101 = rsList.Fields("Para10").Value
                    End If
                End If
                If NOP10 = True Then
                    If IsDBNull(rsList.Fields("Para11").Value) = False Then
                        Para111 = rsList.Fields("Para11").Value
                    End If
                End If
                If NOP11 = True Then
                    If IsDBNull(rsList.Fields("Para12").Value) = False Then
                        Para121 = rsList.Fields("Para12").Value
                    End If
                End If
                ' The barcode is read on every row because the query always selects it.
                If IsDBNull(rsList.Fields("BCN").Value) = False Then
                    Bcn = rsList.Fields("BCN").Value
                End If
                If IsDBNull(rsList.Fields("mutcode").Value) = False Then
                    MainUnit = rsList.Fields("mutcode").Value
                End If
                If IsDBNull(rsList.Fields("autcode").Value) = False Then
                    AltUnit = rsList.Fields("autcode").Value
                End If
                If IsDBNull(rsList.Fields("sutcode").Value) = False Then
                    SUbUnit = rsList.Fields("sutcode").Value
                End If

                ' Each summed quantity goes through funFromateString with its unit's decimal
                ' setting before being stored as a Double.
                If IsDBNull(rsList.Fields("mqty").Value) = False Then
                    MainQty = StockValuationReport.funFromateString(rsList.Fields("mqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                End If
                If IsDBNull(rsList.Fields("aqty").Value) = False Then
                    AltQty = StockValuationReport.funFromateString(rsList.Fields("aqty").Value, AppGlobals.InventorySettings.AltQtyDecimal)
                End If
                If IsDBNull(rsList.Fields("sqty").Value) = False Then
                    SubQty = StockValuationReport.funFromateString(rsList.Fields("sqty").Value, AppGlobals.InventorySettings.SubUnitDecimal)
                End If


                ' Prices are formatted to two decimals by FormatAmount and converted back to
                ' Double; a NULL from the subquery, where no earlier priced row exists, leaves 0.
                If Mrp1 = True Then
                    If IsDBNull(rsList.Fields("MRP").Value) = False Then
                        MRP = CDbl(NumberToWords.FormatAmount(rsList.Fields("MRP").Value, 2))
                    End If
                End If

                If SalPrice1 = True Then
                    If IsDBNull(rsList.Fields("SP1").Value) = False Then
                        SP1 = CDbl(NumberToWords.FormatAmount(rsList.Fields("SP1").Value, 2))
                    End If
                End If

                If SalPrice2 = True Then
                    If IsDBNull(rsList.Fields("SP2").Value) = False Then
                        SP2 = CDbl(NumberToWords.FormatAmount(rsList.Fields("SP2").Value, 2))
                    End If
                End If

                If SalPrice3 = True Then
                    If IsDBNull(rsList.Fields("SP3").Value) = False Then
                        SP3 = CDbl(NumberToWords.FormatAmount(rsList.Fields("SP3").Value, 2))
                    End If
                End If

                If IsDBNull(rsList.Fields("itemcode").Value) = False Then
                    ItemCode = rsList.Fields("itemcode").Value
                End If

                ' A row is considered only if at least one of its three quantities is nonzero.
                ' Example: main 0, alt 2 passes here; with type 1 it is then dropped because main
                ' 0 is not positive.
                If MainQty = 0 And AltQty = 0 And SubQty = 0 Then
                    Si = False
                Else
                    Si = True
                End If

                If Si = True Then
                    SZ = False
                    ' Only the main quantity decides the sign test; alternate and sub quantities
                    ' are ignored for types 1 and 2.
                    If type = 1 Then
                        If MainQty > 0 Then SZ = True
                    ElseIf type = 2 Then
                        If MainQty < 0 Then SZ = True
                    ElseIf type = 3 Then
                        SZ = True
                    End If

                    If SZ = True Then
                        ' Numbers go into the pairs as they are, while the barcode and parameter
                        ' texts go through QuoteSqlString, which keeps quotes inside them from
                        ' breaking the insert.
                        VGP_ItemSearch = New List(Of SqlFormatter.StringPair)
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("ItemCode", ItemCode))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("ItemGrp", ItemGrpName))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("MCCode", MasterCode1))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("MainQty", MainQty))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("MainUnit", MainUnit))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("AltQty", AltQty))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("AltUnit", AltUnit))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("SubQty", SubQty))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("SubUnit", SUbUnit))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("MRP", MRP))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("SP1", SP1))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("SP2", SP2))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("SP3", SP3))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("BCN", SqlFormatter.QuoteSqlString(Bcn)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para1", SqlFormatter.QuoteSqlString(Para11)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para2", SqlFormatter.QuoteSqlString(Para21)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para3", SqlFormatter.QuoteSqlString(Para31)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para4", SqlFormatter.QuoteSqlString(Para41)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para5", SqlFormatter.QuoteSqlString(Para51)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para6", SqlFormatter.QuoteSqlString(Para61)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para7", SqlFormatter.QuoteSqlString(Para71)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para8", SqlFormatter.QuoteSqlString(Para81)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para9", SqlFormatter.QuoteSqlString(Para91)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para10", SqlFormatter.QuoteSqlString(Para101)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para11", SqlFormatter.QuoteSqlString(Para111)))
                        VGP_ItemSearch.Add(New SqlFormatter.StringPair("Para12", SqlFormatter.QuoteSqlString(Para121)))

                        strSQLQuery = ""
                        ' Two passes over the same list build the column names and then the
                        ' values. Example: the first pairs give "INSERT INTO PST
                        ' (ItemCode,ItemGrp,..." and "values ( 123,...", in matching positions.
                        strSQLQuery = " INSERT INTO PST ("
                        For i As Integer = 0 To VGP_ItemSearch.Count - 1
                            Dim QF As SqlFormatter.StringPair = VGP_ItemSearch.Item(i)
                            If i > 0 Then strSQLQuery = strSQLQuery & ","
                            strSQLQuery = strSQLQuery & QF.Key
                            QF = Nothing
                        Next
                        strSQLQuery = strSQLQuery & ") values ( "
                        For k As Integer = 0 To VGP_ItemSearch.Count - 1
                            Dim QF As SqlFormatter.StringPair = VGP_ItemSearch.Item(k)
                            If k > 0 Then strSQLQuery = strSQLQuery & ","
                            strSQLQuery = strSQLQuery & QF.Value
                            QF = Nothing
                        Next
                        strSQLQuery = strSQLQuery & " )"
                        ' One insert is issued per kept row, through the same temporary-table
                        ' executor that cleared PST.
                        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(strSQLQuery, 1)

                    End If
                End If

                ' Advancing before the next test is what ends the loop once EOF is reached.
                rsList.MoveNext()
            Loop
        End If
        ' Hides the bar and processes pending window messages so the UI repaints after the long
        ' loop.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Wraps a name in square brackets and doubles any closing bracket inside it, so it is read as
    ''' a single identifier. Example: a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & columnName.Replace("]", "]]") & "]"
    End Function
#End Region
End Class
