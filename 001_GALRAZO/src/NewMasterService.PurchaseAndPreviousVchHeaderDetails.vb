' Reads voucher header data from tran1 through client-side ADODB recordsets on
' DatabaseHandles.CacheConnection. GetPurchaseVch_Details looks up one voucher by party, voucher
' type and voucher number, formats its date from two optional codes, then sums that voucher's
' GSTSummary tax columns. GetPreviousVchHeader_Details takes the highest-vchcode voucher of a type
' and returns its price-list settings, type codes, currency and the master1 names behind its
' codes. Both start with Response "NOVchFound" and switch it to "VchFound" only when the header
' query returns a row.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Data.OleDb

Partial Public Class NewMasterService

    ''' <summary>
    ''' DDMMType picks the part order (0 day-month-year, 1 month-day-year, 2 year-month-day) and
    ''' DDMMSeprator picks the separator (0 '-', 1 '/', 2 '.'); any other pair leaves DateString
    ''' unset.
    ''' </summary>
    Public Function GetPurchaseVch_Details(ByVal MasterVchType As Integer, ByVal Partycode As Long, ByVal VchNo As String, Optional ByRef DDMMType As Integer = 0, Optional ByRef DDMMSeprator As Integer = 0) As udtPurchaseVch_Details
        GetPurchaseVch_Details.Response = "NOVchFound"
        Dim rsVchDetails As ADODB.Recordset
        Dim sqlstr As String
        Dim VchDate As DateTime

        rsVchDetails = New ADODB.Recordset
        rsVchDetails.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only VchNo is text, so only it has single quotes doubled before being embedded. If
        ' several rows match, top 1 with vchcode descending keeps the one with the highest
        ' vchcode. The subquery turns the v3 code into its master1 Name.
        sqlstr = "Select top 1 dated , vchcode,v23 ,v24, (select Name from master1 where code = tran1.v3) as stptName  from tran1 where v1 = " & Partycode & " and [VchType] = " & MasterVchType & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  order by vchcode desc"
        If rsVchDetails.State = 1 Then rsVchDetails.Close()
        rsVchDetails.Open(sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' With a client-side cursor, ADO has fetched the whole result, so RecordCount holds the
        ' real row count.
        If rsVchDetails.RecordCount > 0 Then
            GetPurchaseVch_Details.Response = "VchFound"
            ' Fields are read by position here, so index 1 is vchcode and index 0 below is dated,
            ' following the select list order.
            GetPurchaseVch_Details.VchCode = CLng(rsVchDetails.Fields(1).Value)
            GetPurchaseVch_Details.CurrencyCode = CLng(rsVchDetails.Fields("v23").Value)
            GetPurchaseVch_Details.CurrencyRate = CDbl(rsVchDetails.Fields("v24").Value)
            GetPurchaseVch_Details.STPTType = CStr(rsVchDetails.Fields("stptName").Value)
            VchDate = CDate(rsVchDetails.Fields(0).Value)
            ' The separators are quoted inside the format strings, so they stay literal. An
            ' unquoted '/' would become the current culture's date separator. For example, type 1
            ' with separator 1 yields the MM/dd/yyyy layout.
            If DDMMType = 0 And DDMMSeprator = 0 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("dd'-'MM'-'yyyy")
            End If
            If DDMMType = 0 And DDMMSeprator = 1 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("dd'/'MM'/'yyyy")
            End If
            If DDMMType = 0 And DDMMSeprator = 2 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("dd'.'MM'.'yyyy")
            End If
            If DDMMType = 1 And DDMMSeprator = 0 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("MM'-'dd'-'yyyy")
            End If
            If DDMMType = 1 And DDMMSeprator = 1 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("MM'/'dd'/'yyyy")
            End If
            If DDMMType = 1 And DDMMSeprator = 2 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("MM'.'dd'.'yyyy")
            End If
            If DDMMType = 2 And DDMMSeprator = 0 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("yyyy'-'MM'-'dd")
            End If
            If DDMMType = 2 And DDMMSeprator = 1 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("yyyy'/'MM'/'dd")
            End If
            If DDMMType = 2 And DDMMSeprator = 2 Then
                GetPurchaseVch_Details.DateString = VchDate.ToString("yyyy'.'MM'.'dd")
            End If
        End If

        ' VchCode keeps its default of 0 when no header row was found, so the GST query runs only
        ' for a matched voucher.
        If GetPurchaseVch_Details.VchCode > 0L Then

            ' An aggregate with no GROUP BY always returns one row. When GSTSummary has no lines
            ' for the voucher, every sum is NULL, hence the IsDBNull checks that leave the amounts
            ' at their defaults.
            sqlstr = "Select sum(taxamt) as tax , sum(IGSTAmt) as IGST , sum(CGSTAmt) as CGST , sum(SGSTAmt) as SGST  from GSTSummary where vchcode =  " & GetPurchaseVch_Details.VchCode
            If rsVchDetails.State = 1 Then rsVchDetails.Close()
            rsVchDetails.Open(sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rsVchDetails.RecordCount > 0 Then
                ' Position 0 is the taxamt sum, and it is stored as the taxable amount.
                If Not IsDBNull(rsVchDetails.Fields(0).Value) Then
                    GetPurchaseVch_Details.VchTaxableAmt = CDbl(rsVchDetails.Fields(0).Value)
                End If

                If Not IsDBNull(rsVchDetails.Fields(1).Value) Then
                    GetPurchaseVch_Details.IGSTAmt = CDbl(rsVchDetails.Fields(1).Value)
                End If
                If Not IsDBNull(rsVchDetails.Fields(2).Value) Then
                    GetPurchaseVch_Details.CGSTAmt = CDbl(rsVchDetails.Fields(2).Value)
                End If
                If Not IsDBNull(rsVchDetails.Fields(3).Value) Then
                    GetPurchaseVch_Details.SGSTAmt = CStr(rsVchDetails.Fields(3).Value)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Filters on voucher type alone, with no party or number, so the result describes the most
    ''' recent voucher of that type by vchcode.
    ''' </summary>
    Public Function GetPreviousVchHeader_Details(ByVal MasterVchType As Integer) As udtTran_PreviousVchHeaderDetails
        GetPreviousVchHeader_Details.Response = "NOVchFound"
        Dim rsVchDetails As ADODB.Recordset
        Dim sqlstr As String
        Dim VchDate As DateTime

        rsVchDetails = New ADODB.Recordset
        rsVchDetails.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Each name subquery uses top 1, so a code with duplicate master1 rows still yields a
        ' single value. v3, v1, v38 and v2 are resolved to the sale/purchase type, party, second
        ' party and material centre names.
        sqlstr = "Select top 1 dated , vchcode,v23 ,v24,v25,v31,v33,v32,v34,MatIssRecType,Type,RecType,AdjRecType, (select  top 1 Name from master1 where master1.code = tran1.v3) as stptName, (select  top 1 Name from master1 where master1.code = tran1.v1) as PartyName, (select  top 1 Name from master1 where master1.code = tran1.v38) as PartyName2, (select  top 1 Name from master1 where master1.code = tran1.v2) as MCName  from tran1 where  [VchType] = " & MasterVchType & "    order by vchcode desc"
        If rsVchDetails.State = 1 Then rsVchDetails.Close()
        ' The cursor location is set to client, so ADO supplies a static client cursor and
        ' RecordCount stays usable even though forward-only is requested.
        rsVchDetails.Open(sqlstr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        If rsVchDetails.RecordCount > 0 Then
            GetPreviousVchHeader_Details.Response = "VchFound"

            ' A name is NULL when its code has no master1 match, so each name is checked before
            ' conversion and left at its default otherwise.
            If Not IsDBNull(rsVchDetails.Fields("stptName").Value) Then
                GetPreviousVchHeader_Details.SalePurTypeName = CStr(rsVchDetails.Fields("stptName").Value)
            End If
            If Not IsDBNull(rsVchDetails.Fields("PartyName").Value) Then
                GetPreviousVchHeader_Details.PartyName = CStr(rsVchDetails.Fields("PartyName").Value)
            End If
            If Not IsDBNull(rsVchDetails.Fields("PartyName2").Value) Then
                GetPreviousVchHeader_Details.PartyName2 = CStr(rsVchDetails.Fields("PartyName2").Value)
            End If
            If Not IsDBNull(rsVchDetails.Fields("MCName").Value) Then
                GetPreviousVchHeader_Details.MatCentName = CStr(rsVchDetails.Fields("MCName").Value)
            End If

            ' The price-list columns do not map in select order. v25 is the multi-price list, v34
            ' the parameter list, v31 the serial-number list, v33 the batch list and v32 the
            ' MRP-wise list.
            GetPreviousVchHeader_Details.ItemMultiPriceLst = CInt(rsVchDetails.Fields("v25").Value)
            GetPreviousVchHeader_Details.ParameterPriceLst = CInt(rsVchDetails.Fields("v34").Value)
            GetPreviousVchHeader_Details.ItemSrnoPriceLst = CInt(rsVchDetails.Fields("v31").Value)
            GetPreviousVchHeader_Details.BatchPriceLst = CInt(rsVchDetails.Fields("v33").Value)
            GetPreviousVchHeader_Details.MRPWisePriceLst = CInt(rsVchDetails.Fields("v32").Value)
            GetPreviousVchHeader_Details.MatIssRecType = CInt(rsVchDetails.Fields("MatIssRecType").Value)
            GetPreviousVchHeader_Details.Type = CInt(rsVchDetails.Fields("Type").Value)
            GetPreviousVchHeader_Details.Rectype = CInt(rsVchDetails.Fields("RecType").Value)
            GetPreviousVchHeader_Details.RectypeAdjustID = CInt(rsVchDetails.Fields("AdjRecType").Value)
            GetPreviousVchHeader_Details.CurrencyCode = CLng(rsVchDetails.Fields("v23").Value)
            GetPreviousVchHeader_Details.CurrencyRate = CDbl(rsVchDetails.Fields("v24").Value)
            VchDate = CDate(rsVchDetails.Fields(0).Value)
        End If

    End Function

End Class
