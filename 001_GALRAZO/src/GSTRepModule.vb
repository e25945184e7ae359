' Rebuilds the ReportLoadData table as a flat list of GST rows in three passes, each of which
' reads source rows, derives labels and amounts, and appends one INSERT per row. The first pass
' reads per-voucher tax totals from gstsummary and looks up party details from BillSettlement or
' master1 whenever the voucher changes. It classifies each row by taxationtype, transactiontype
' and ZeroTaxType and tags it with V16 = 1. The second pass adds RecType 2 rows from GSTR1Summary
' (V16 = 2), and the third adds monthly TranType 6 rows (V16 = 6); both resolve place-of-supply
' names from master1. The table is emptied once at the start, so rows from an earlier run are not
' kept, and the progress bar restarts for each pass.
Partial Public Class GSTRepModule

    ''' <summary>
    ''' ReportFilters(0) and ReportFilters(1) are passed both to StockValuationReport.GetWhereString
    ''' and to StockValuationReport.GetMonthNumber. ReportFilters(5) chooses how the first pass sets
    ''' amounts and invoice types. Nothing is returned; the result is the set of rows left in
    ''' ReportLoadData.
    ''' </summary>
    Public Sub loadReconcileGSTR1_Details(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef ReportFilters As ArrayList)

        Dim wFilter As String
        ' The same WHERE fragment is spliced into the gstsummary query and into the GSTR1Summary
        ' adjustment query, so both tables must carry the columns it names. The final TranType 6
        ' pass filters by month numbers instead and does not use it.
        wFilter = StockValuationReport.GetWhereString(ReportFilters(0), ReportFilters(1))
        Dim s As String
        Dim Rs As New ADODB.Recordset


        ' The outer select wraps a UNION ALL of two aggregates over gstsummary so that one ORDER
        ' BY covers both halves. Each result row holds one voucher's totals for one combination of
        ' tax rate, taxation type, transaction type, ZeroTaxType and LocalInterstate, so a voucher
        ' with two rates yields two rows.
        s = "select * from (select dated,vchcode,vchno,SeriesCode,vchtype,partycode,taxationtype,transactiontype,taxrate,ZeroTaxType,LocalInterstate   "
        ' BillAmt is the voucher's amount from tran1 and is repeated on every rate row of that
        ' voucher. The loop below decides whether to count it once, or to use it only for the size
        ' test.
        s = s & ",(select amount from tran1 where vchcode=gstsummary.vchcode) as BillAmt"
        s = s & ",sum(taxamt) as TaxableAmt,sum(IgstAmt) as IAmt,sum(CgstAmt) as CAmt,sum(SgstAmt) as SAmt"
        s = s & ",sum(SurchargeAmt) as CessAmt,sum(AcessAmt) as AcessAmt1 from gstsummary "
        ' The first half keeps only rows whose gstsummary vchtype is 9 or 3, within the caller's
        ' filter.
        s = s & " where  " & wFilter & " and vchtype in (9,3) "
        s = s & " group by dated,vchcode,vchtype,partycode,taxrate,taxationtype,transactiontype,vchno,SeriesCode,ZeroTaxType ,LocalInterstate   "
        s = s & " union all "
        s = s & "select dated,vchcode,vchno,SeriesCode,vchtype,partycode,taxationtype,transactiontype,taxrate,ZeroTaxType,LocalInterstate  "
        s = s & ",(select amount from tran1 where vchcode=gstsummary.vchcode) as BillAmt"
        s = s & " ,sum(taxamt) as TaxableAmt,sum(IgstAmt) as IAmt"
        s = s & " ,sum(CgstAmt) as CAmt,sum(SgstAmt) as SAmt,sum(SurchargeAmt) as CessAmt,sum(AcessAmt) as AcessAmt1"
        ' The second half selects by vchcode instead of vchtype. A voucher enters only if its
        ' tran1 record has vchtype 17 or 18 and a t1 that equals one of the two quoted texts
        ' exactly, so any other wording in tran1 leaves the voucher out.
        s = s & "  from gstsummary  where  " & wFilter & " and vchcode in (select vchcode from tran1 where vchtype in  (17,18) and t1 in  ('Dr. Note Issued against Sale','Cr. Note Issued against Sale')) "
        s = s & " group by dated,vchcode,vchtype,partycode,taxrate,taxationtype,transactiontype,vchno,SeriesCode,ZeroTaxType,LocalInterstate    "
        ' Sorting by date, number and code puts the rows of one voucher next to each other. The
        ' party cache and the once-per-voucher BillAmt rule below depend on that order.
        s = s & " ) as v   order by dated,vchno,vchcode"

        Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)


        ' ReportLoadData is emptied before any insert, so each call rebuilds it from nothing; all
        ' three passes below only append to it.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("delete from ReportLoadData", 1)
        ' ProgressCounter is the 1-based position of the current row within the active pass and is
        ' reset to 1 before each pass.
        ProgressCounter = 1

        ' These working values are shared by all three passes. The first pass resets some per row
        ' and others only when the voucher changes; the later passes reset the ones they use at
        ' the top of each row.
        Dim billamt As Double = 0
        Dim totalamt As Double = 0
        ' lastvchcode starts at 99999999, so the first row counts as a new voucher for the BillAmt
        ' rule unless its vchcode is exactly that value.
        Dim lastvchcode As Long = 99999999
        Dim dealertype As Integer = 0
        Dim gstnno As String = ""
        Dim pname As String = ""
        Dim POS As String = ""
        Dim POS1 As Integer = 0
        Dim region As String = ""
        Dim b2c As Boolean = False
        Dim exp As Boolean = False
        Dim exem As Boolean = False
        Dim nrzr As Boolean = False
        Dim ng As Boolean = False
        Dim AutoValue As String = ""
        Dim invxtype As String = ""


        ' MR1 is reused for every lookup query in all three passes; each lookup replaces the
        ' previous recordset.
        Dim MR1 As ADODB.Recordset
        MR1 = New ADODB.Recordset

        Dim i3 As Integer = 0
        ' partyvchcode records which voucher's party details are currently held. Starting at
        ' -9999999999 makes the first row trigger a lookup unless its vchcode equals that value.
        Dim partyvchcode As Long = -9999999999


        ' RecordCount is also the divisor of the progress value, and the guard skips the loop
        ' entirely when the query returns no rows.
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF

                ' Progress is set before the counter advances, so with 4 rows the bar shows 25,
                ' 50, 75 and 100. Assigning to the Integer Value rounds the Double, so 1/3*100 =
                ' 33.33 shows as 33.
                PrgressBar.Value = ProgressCounter / Rs.RecordCount * 100
                ProgressCounter += 1

                ' The category flags and region are cleared for every row, because one voucher can
                ' produce rows of different types.
                region = ""
                b2c = False
                exp = False
                exem = False
                nrzr = False
                ng = False

                ' Party details are fetched only when vchcode differs from the previous row's.
                ' Consecutive rows of the same voucher reuse dealertype, gstnno, pname, POS and
                ' POS1 from the first of them.
                If partyvchcode <> Rs.Fields("vchcode").Value Then

                    ' i3 = 1 means the party is read from master1. It stays 1 for vouchers that
                    ' are not vchtype 3 or 9, and for those with no BillSettlement row.
                    i3 = 1
                    dealertype = 0
                    gstnno = ""
                    pname = ""
                    POS = ""
                    POS1 = 0


                    ' For vchtype 3 or 9, the party data stored in BillSettlement for this voucher
                    ' is tried first. Its stateName code also yields the place-of-supply name and
                    ' V2 value from master1.
                    If Rs.Fields("vchtype").Value = 3 Or Rs.Fields("vchtype").Value = 9 Then
                        s = "select gstreport,DealerType,GSTTIN,PartyName,stateName "
                        s = s & ",(select name from master1 where code=BillSettlement.stateName) as BillPOS "
                        s = s & ",(select V2 from master1 where code=BillSettlement.stateName) as BillPOS1 "
                        s = s & " from BillSettlement where vchcode=" & Rs.Fields("vchcode").Value & " "
                        MR1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
                        If MR1.RecordCount > 0 Then
                            Do While Not MR1.EOF
                                ' If BillSettlement returns several rows for the voucher, each one
                                ' overwrites the previous, so the last row read wins. Apart from
                                ' the blank-row rule below, only a gstreport of 1 sends the lookup
                                ' on to master1.
                                i3 = MR1.Fields("gstreport").Value
                                dealertype = MR1.Fields("DealerType").Value
                                gstnno = MR1.Fields("GSTTIN").Value
                                pname = MR1.Fields("PartyName").Value
                                pname = pname.Replace("'", "''")
                                ' POS and POS1 keep their cleared values, "" and 0, when the
                                ' master1 state lookup returns null.
                                If Not IsDBNull(MR1.Fields("BillPOS").Value) Then
                                    POS = MR1.Fields("BillPOS").Value
                                End If
                                If Not IsDBNull(MR1.Fields("BillPOS1").Value) Then
                                    POS1 = MR1.Fields("BillPOS1").Value
                                End If
                                ' A row whose gstreport, DealerType and stateName are all 0, and
                                ' whose GSTTIN and PartyName are blank after trimming, carries no
                                ' usable party data. In that case i3 is forced to 1 so that
                                ' master1 is used instead.
                                If i3 = 0 And dealertype = 0 And Trim(gstnno) = "" And Trim(pname) = "" And MR1.Fields("stateName").Value = 0 Then
                                    i3 = 1
                                End If
                                MR1.MoveNext()
                            Loop
                        End If

                    End If

                    ' This is reached when BillSettlement was skipped, empty, flagged with
                    ' gstreport 1, or blank. The party's master1 record, found by the row's
                    ' partycode, supplies dealertype, gstnno and pname, and replaces POS and POS1
                    ' wherever its state lookups are not null.
                    If i3 = 1 Then
                        s = "select name as PartyName,v11 as PartyDealerType,T10 as PartyGStNo,V10 "
                        ' The party record's V10 holds a master1 code whose name and V2 become POS
                        ' and POS1. This is the same pair that the BillSettlement branch reads
                        ' through stateName.
                        s = s & ",(select name from master1 as m1 where code=master1.V10) as PartyPOS "
                        s = s & ",(select V2 from master1 as m1 where code=master1.V10) as PartyPOS1 "
                        s = s & " from master1 where code=" & Rs.Fields("partycode").Value & ""
                        MR1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
                        If MR1.RecordCount > 0 Then
                            Do While Not MR1.EOF
                                dealertype = MR1.Fields("PartyDealerType").Value
                                gstnno = MR1.Fields("PartyGStNo").Value
                                pname = MR1.Fields("PartyName").Value
                                pname = pname.Replace("'", "''")
                                If Not IsDBNull(MR1.Fields("PartyPOS").Value) Then
                                    POS = MR1.Fields("PartyPOS").Value
                                End If
                                If Not IsDBNull(MR1.Fields("PartyPOS1").Value) Then
                                    POS1 = MR1.Fields("PartyPOS1").Value
                                End If
                                MR1.MoveNext()
                            Loop
                        End If
                    End If

                End If

                ' This is recorded after the lookup block, so the next row with the same vchcode
                ' skips the lookup.
                partyvchcode = Rs.Fields("vchcode").Value
                ' Both amounts are cleared for every row; a branch below that finds nothing to add
                ' leaves them at 0.
                billamt = 0
                totalamt = 0

                ' When ReportFilters(5) is "N", amounts come from the voucher's tran1 BillAmt and
                ' rows are classified by taxation and transaction type alone. Any other value
                ' derives the invoice type from ZeroTaxType and the amount from the row's own tax
                ' columns.
                If ReportFilters(5) = "N" Then
                    invxtype = "Tax"
                    ' BillAmt is counted only on the first row of each voucher. A voucher with
                    ' rows at two rates and BillAmt 1180 gives billamt 1180 and then 0, so summing
                    ' V10 over the voucher yields 1180 once.
                    If lastvchcode <> Rs.Fields("vchcode").Value Then
                        billamt = Rs.Fields("BillAmt").Value
                    Else
                        billamt = 0
                    End If
                    ' totalamt always holds the whole voucher's BillAmt, even on later rows, so
                    ' the size test for unregistered rows below judges the whole bill rather than
                    ' the current row's share.
                    totalamt = Rs.Fields("BillAmt").Value
                    lastvchcode = Rs.Fields("vchcode").Value


                    ' The b2c checks flag taxationtype 0, 1, 2 or 5 with transactiontype 0, 1, 3
                    ' or 4, and taxationtype 3, 6 or 7 with transactiontype 3 or 4. For example,
                    ' taxationtype 1 with transactiontype 3 sets b2c.
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        b2c = True
                    End If

                    ' transactiontype 2 sets exp instead of b2c, for every taxationtype except 4.
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        exp = True
                    End If


                    ' taxationtype 3 goes to exem only with transactiontype 0 or 1; its
                    ' transactiontype 2, 3 and 4 cases are covered by the exp and b2c checks
                    ' above.
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        exem = True
                    End If


                    ' taxationtype 4 sets ng for every transactiontype from 0 to 4. No b2c or exp
                    ' check above includes taxationtype 4, so these rows never get another flag.
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 2 Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 3 Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 4 Then
                        ng = True
                    End If

                    ' taxationtype 6 or 7 with transactiontype 0 or 1 sets nrzr. Across this whole
                    ' grid each pair sets at most one flag. A pair outside it, such as
                    ' transactiontype 5 or taxationtype 8, sets none and leaves AutoValue empty.
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        nrzr = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 0 Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 1 Then
                        nrzr = True
                    End If

                Else

                    ' ZeroTaxType 0 gives "Exempt", 1 or 2 give "NRZR", 3 gives "NG", and any
                    ' other value, such as 4, gives "Tax".
                    If Rs.Fields("ZeroTaxType").Value = 0 Then
                        invxtype = "Exempt"
                    ElseIf Rs.Fields("ZeroTaxType").Value = 1 Or Rs.Fields("ZeroTaxType").Value = 2 Then
                        invxtype = "NRZR"
                    ElseIf Rs.Fields("ZeroTaxType").Value = 3 Then
                        invxtype = "NG"
                    Else
                        invxtype = "Tax"
                    End If


                    ' Here billamt is the row's own gross: the TaxableAmt, IAmt, CAmt, SAmt and
                    ' CessAmt sums, with nulls skipped. AcessAmt1 is selected but not added. For
                    ' TaxableAmt -1000, IAmt 0, CAmt -90, SAmt -90 and CessAmt 0, the sum is
                    ' -1180, which is made positive below.
                    If Not IsDBNull(Rs.Fields("TaxableAmt").Value) Then billamt = Rs.Fields("TaxableAmt").Value
                    If Not IsDBNull(Rs.Fields("IAmt").Value) Then billamt = billamt + Rs.Fields("IAmt").Value
                    If Not IsDBNull(Rs.Fields("CAmt").Value) Then billamt = billamt + Rs.Fields("CAmt").Value
                    If Not IsDBNull(Rs.Fields("SAmt").Value) Then billamt = billamt + Rs.Fields("SAmt").Value
                    If Not IsDBNull(Rs.Fields("CessAmt").Value) Then billamt = billamt + Rs.Fields("CessAmt").Value
                    ' The sign is dropped, so in this branch totalamt and V10 are never negative.
                    ' This keeps the 250000 size test below working for rows whose tax columns are
                    ' negative.
                    If billamt < 0 Then billamt = billamt * -1
                    ' Unlike the "N" branch, every row carries its own amount here, so rows of one
                    ' voucher are not reduced to a single bill amount.
                    totalamt = billamt

                    ' This uses the same taxation/transaction grid as the other branch, but each
                    ' cell also checks invxtype. For taxationtype 0, 1, 2 or 5 with
                    ' transactiontype 0, 1, 3 or 4, "Tax" sets b2c, "Exempt" sets exem, "NRZR"
                    ' sets nrzr and "NG" sets ng. For example, taxationtype 2 with transactiontype
                    ' 1 and ZeroTaxType 3 sets ng.
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NG" Then
                        ng = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NG" Then
                        ng = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    ' taxationtype 3 follows the same four-way split, but only for transactiontype
                    ' 3 and 4.
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    ' taxationtype 6 and 7 likewise split four ways, for transactiontype 3 and 4
                    ' only.
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Tax" Then
                        b2c = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If


                    ' For transactiontype 2, a "Tax" row sets exp instead of b2c, while the other
                    ' three invoice types still map to their own flags; taxationtype 4 is again
                    ' left out.
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 0 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 1 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 2 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 5 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Tax" Then
                        exp = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If

                    ' In the remaining cells only one invoice type sets a flag: taxationtype 3
                    ' with transactiontype 0 or 1 needs "Exempt", taxationtype 4 needs "NG", and
                    ' taxationtype 6 or 7 with transactiontype 0 or 1 needs "NRZR". A mismatch,
                    ' such as taxationtype 4 with ZeroTaxType 0, sets no flag, and AutoValue stays
                    ' empty.
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 3 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "Exempt" Then
                        exem = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NG" Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NG" Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 2 And invxtype = "NG" Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 3 And invxtype = "NG" Then
                        ng = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 4 And Val(Rs.Fields("transactiontype").Value) = 4 And invxtype = "NG" Then
                        ng = True
                    End If

                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 6 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If


                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 0 And invxtype = "NRZR" Then
                        nrzr = True
                    End If
                    If Val(Rs.Fields("taxationtype").Value) = 7 And Val(Rs.Fields("transactiontype").Value) = 1 And invxtype = "NRZR" Then
                        nrzr = True
                    End If

                End If

                ' AutoValue takes the last true flag in this order, so ng outranks nrzr, exem, exp
                ' and b2c if several are set. With no flag set, the row is stored with an empty
                ' T6.
                AutoValue = ""
                If b2c = True Then AutoValue = "b2bB2C"
                If exp = True Then AutoValue = "Export"
                If exem = True Then AutoValue = "Exempt"
                If nrzr = True Then AutoValue = "NillRated"
                If ng = True Then AutoValue = "NonGst"


                ' dealertype 1, 2, 3, 22, 23, 24 or 26 counts as "Reg". Every other value,
                ' including the 0 left when no party record was found, gives "UnReg".
                If dealertype = 22 Or dealertype = 23 Or dealertype = 24 Or dealertype = 26 Or dealertype = 1 Or dealertype = 2 Or dealertype = 3 Then
                    region = "Reg"
                Else
                    region = "UnReg"
                End If

                ' Each row builds its own list of column/value pairs. The values are already SQL
                ' literals (quoted strings, #-delimited dates or numbers) and are pasted into the
                ' statement unchanged.
                Dim insertquery As String = ""
                Dim insertfields As New List(Of SqlFormatter.StringPair)
                Dim k As Integer = 0


                ' The date is formatted as dd-MMM-yyyy and wrapped in # so the statement carries a
                ' date literal; the month abbreviation follows the current culture's formatting.
                Dim d As String = Format(Rs.Fields("dated").Value, "dd-MMM-yyyy")
                insertfields.Add(New SqlFormatter.StringPair("Dated1", "#" & d & "#"))
                insertfields.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(Trim(Rs.Fields("vchno").Value))))
                insertfields.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(gstnno)))
                insertfields.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(pname)))
                insertfields.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(POS)))
                insertfields.Add(New SqlFormatter.StringPair("T5", SqlFormatter.QuoteSqlString(invxtype)))
                insertfields.Add(New SqlFormatter.StringPair("T6", SqlFormatter.QuoteSqlString(AutoValue)))
                insertfields.Add(New SqlFormatter.StringPair("T7", SqlFormatter.QuoteSqlString(region)))

                ' T8 is "Y" only for taxationtype 5, and "N" for every other value.
                If Val(Rs.Fields("taxationtype").Value) = 5 Then
                    insertfields.Add(New SqlFormatter.StringPair("T8", SqlFormatter.QuoteSqlString("Y")))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("T8", SqlFormatter.QuoteSqlString("N")))
                End If

                ' T9 labels transactiontype 0 or 1 as "Regular B2B", 3 as "SEZ Unit" and 4 as
                ' "Deemed Export"; anything else, including 2, is left empty.
                If Val(Rs.Fields("transactiontype").Value) = 1 Or Val(Rs.Fields("transactiontype").Value) = 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("Regular B2B")))
                Else
                    If Val(Rs.Fields("transactiontype").Value) = 3 Then
                        insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("SEZ Unit")))
                    Else
                        If Val(Rs.Fields("transactiontype").Value) = 4 Then
                            insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("Deemed Export")))
                        Else
                            insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("")))
                        End If
                    End If
                End If

                ' T10 is set only for unregistered rows. LocalInterstate 0 gives "B2CS" whatever
                ' the amount; otherwise a totalamt of 250000 or more gives "B2CL". An interstate
                ' row with totalamt 300000 gets "B2CL", one with 249999.99 gets "B2CS", and
                ' registered rows get an empty T10.
                If region = "UnReg" Then
                    If Rs.Fields("LocalInterstate").Value = 0 Then
                        insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("B2CS")))
                    ElseIf totalamt >= 250000 Then
                        insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("B2CL")))
                    Else
                        insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("B2CS")))
                    End If
                Else
                    insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("")))
                End If


                ' V1 to V6 copy the row's voucher code, series, voucher type, party code, taxation
                ' type and transaction type as Doubles.
                insertfields.Add(New SqlFormatter.StringPair("V1", CDbl(Rs.Fields("vchcode").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V2", CDbl(Rs.Fields("SeriesCode").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V3", CDbl(Rs.Fields("vchtype").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V4", CDbl(Rs.Fields("partycode").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V5", CDbl(Rs.Fields("taxationtype").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V6", CDbl(Rs.Fields("transactiontype").Value)))

                ' V7 stores the absolute tax rate, so a rate of -18 becomes 18, while the amounts
                ' in V11 to V15 keep their signs.
                If Rs.Fields("taxrate").Value < 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value * -1)))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value)))
                End If

                ' V8 and V9 carry the resolved dealertype and POS1. V10 is billamt, which in the
                ' "N" mode is non-zero only on a voucher's first row.
                insertfields.Add(New SqlFormatter.StringPair("V8", CDbl(dealertype)))
                insertfields.Add(New SqlFormatter.StringPair("V9", CDbl(POS1)))
                insertfields.Add(New SqlFormatter.StringPair("V10", CDbl(billamt)))

                ' V11 keeps TaxableAmt unchanged for "b2bB2C" rows. Otherwise a vchtype 17 row is
                ' negated, so TaxableAmt 500 is stored as -500, and vchtype 18 or any other type
                ' keeps its sign.
                If AutoValue = "b2bB2C" Then
                    insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value)))
                Else
                    If Rs.Fields("vchtype").Value = 17 Then
                        insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value) * -1))
                    ElseIf Rs.Fields("vchtype").Value = 18 Then
                        insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value)))
                    Else
                        insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value)))
                    End If
                End If

                ' The tax columns are copied with their signs exactly as the aggregate returned
                ' them.
                insertfields.Add(New SqlFormatter.StringPair("V12", CDbl(Rs.Fields("IAmt").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V13", CDbl(Rs.Fields("CAmt").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V14", CDbl(Rs.Fields("SAmt").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V15", CDbl(Rs.Fields("CessAmt").Value)))
                ' V16 marks which pass wrote the row: 1 here, 2 for the adjustment rows and 6 for
                ' the month summary rows.
                insertfields.Add(New SqlFormatter.StringPair("V16", CDbl(1)))
                ' V17 copies LocalInterstate here. The later passes, whose queries lack that
                ' column, derive it from whether IGST is zero.
                insertfields.Add(New SqlFormatter.StringPair("V17", CDbl(Rs.Fields("LocalInterstate").Value)))


                insertquery = ""
                ' The statement is built in two loops over the same list, names first and then
                ' values, so the k-th column always receives the k-th value. With the fields above
                ' it reads INSERT INTO ReportLoadData (Dated1,T1,...,V17) values (
                ' #date#,'...',...,LocalInterstate ).
                insertquery = " INSERT INTO ReportLoadData ("
                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Key
                    FI = Nothing
                Next
                insertquery = insertquery & ") values ( "

                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Value
                    FI = Nothing
                Next
                insertquery = insertquery & " )"

                ' Each row is written by its own statement as soon as it is built, so rows
                ' inserted before a failure remain in ReportLoadData.
                AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(insertquery, 1)
                Rs.MoveNext()
            Loop
        End If


        'Add adjustment data

        s = "select RecType,TranType,Dated,VchNo,GSTIN"
        ' This pass reads RecType 2 rows with TranType 1 or 2 from GSTR1Summary, within the same
        ' WHERE filter. pname is the name of the first master1 record with mastertype 2 whose t10
        ' equals the row's GSTIN; top 1 keeps the subquery to one value when several records share
        ' a GSTIN.
        s = s & ",(select top 1 name from master1 where mastertype=2 and t10=GSTR1Summary.GSTIN) as pname"

        ' vtype and billamt come from the RecType 1 row with the same vchno, Dated and GSTIN. When
        ' none matches they are null, and the loop falls back to an unregistered party and a zero
        ' amount.
        s = s & ",(select InvType  from GSTR1Summary as gs where gs.RecType =1 and gs.vchno=GSTR1Summary.vchno and gs.Dated=GSTR1Summary.Dated and gs.GSTIN=GSTR1Summary.GSTIN )  as vtype"
        ' vchcode and seriescode are selected as constant 0, and the pass also writes 0 to V1 and
        ' V2.
        s = s & ",0 as vchcode,0 as seriescode"
        ' pcode uses the same first master1 record that pname comes from, matched by GSTIN with
        ' mastertype 2.
        s = s & ",(select top 1 code from master1 where mastertype=2 and t10=GSTR1Summary.GSTIN) as pcode"
        s = s & ",TaxRate,pos"
        s = s & ",(select totalamt from GSTR1Summary as gs where gs.RecType =1 and gs.vchno=GSTR1Summary.vchno and gs.Dated=GSTR1Summary.Dated and gs.GSTIN=GSTR1Summary.GSTIN )  as billamt "
        s = s & ",TaxableAmt,CGST,SGST,IGST,Cess"
        ' Only RecType 2 rows with TranType 1 or 2 are read here; TranType 6 rows are handled by
        ' the last pass.
        s = s & " from GSTR1Summary  where " & wFilter & " and RecType=2  and trantype  in (1,2) "
        Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
        ' Progress restarts at 1 for this pass and is measured against this query's row count.
        ProgressCounter = 1
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                PrgressBar.Value = ProgressCounter / Rs.RecordCount * 100
                ProgressCounter += 1
                ' Every adjustment row starts as a "Tax" / "b2bB2C" row with no party data. Only
                ' GSTIN, pname, pcode, pos and vtype below can change that.
                gstnno = ""
                pname = ""
                POS = ""
                POS1 = 0
                dealertype = 0
                invxtype = "Tax"
                AutoValue = "b2bB2C"
                Dim pcode As Long = 0

                ' Null columns leave the defaults: no master1 match gives pcode 0 and an empty
                ' name, and a null pos keeps POS1 at 0.
                If Not IsDBNull(Rs.Fields("pcode").Value) Then pcode = Val(Rs.Fields("pcode").Value)
                If Not IsDBNull(Rs.Fields("GSTIN").Value) Then gstnno = Rs.Fields("GSTIN").Value
                If Not IsDBNull(Rs.Fields("pname").Value) Then pname = Rs.Fields("pname").Value
                If Not IsDBNull(Rs.Fields("pos").Value) Then POS1 = Rs.Fields("pos").Value

                If Not IsDBNull(Rs.Fields("vtype").Value) Then
                    ' Only vtype "R" makes the row registered, by setting dealertype to 22, one of
                    ' the codes the region test accepts. Any other or null vtype leaves dealertype
                    ' 0, and so the row is "UnReg".
                    If Rs.Fields("vtype").Value = "R" Then dealertype = 22
                End If

                pname = pname.Replace("'", "''")
                ' POS1 is a numeric value from GSTR1Summary, so its name is looked up as the
                ' master1 record of mastertype 56 whose v2 matches it. With no match, POS stays
                ' empty.
                s = "select top 1 name as PosName from master1 where mastertype=56 and v2=" & POS1 & ""
                MR1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
                If MR1.RecordCount > 0 Then
                    Do While Not MR1.EOF
                        If Not IsDBNull(MR1.Fields("PosName").Value) Then POS = MR1.Fields("PosName").Value
                        MR1.MoveNext()
                    Loop
                End If

                billamt = 0
                ' billamt is the matched RecType 1 row's totalamt, or 0 when there is no match.
                If Not IsDBNull(Rs.Fields("billamt").Value) Then billamt = Rs.Fields("billamt").Value

                ' This is the same registered-dealer test as the first pass, here driven only by
                ' vtype.
                If dealertype = 22 Or dealertype = 23 Or dealertype = 24 Or dealertype = 26 Or dealertype = 1 Or dealertype = 2 Or dealertype = 3 Then
                    region = "Reg"
                Else
                    region = "UnReg"
                End If

                Dim insertquery As String = ""
                Dim insertfields As New List(Of SqlFormatter.StringPair)
                Dim k As Integer = 0

                ' Dates come from the GSTR1Summary row and use the same # literal format as the
                ' first pass.
                Dim d As String = Format(Rs.Fields("Dated").Value, "dd-MMM-yyyy")
                insertfields.Add(New SqlFormatter.StringPair("Dated1", "#" & d & "#"))
                insertfields.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(Trim(Rs.Fields("VchNo").Value))))
                insertfields.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(gstnno)))
                insertfields.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(pname)))
                insertfields.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(POS)))
                insertfields.Add(New SqlFormatter.StringPair("T5", SqlFormatter.QuoteSqlString(invxtype)))
                insertfields.Add(New SqlFormatter.StringPair("T6", SqlFormatter.QuoteSqlString(AutoValue)))
                insertfields.Add(New SqlFormatter.StringPair("T7", SqlFormatter.QuoteSqlString(region)))
                ' T8, T9 and T10 are fixed for these rows as "Y", "Regular B2B" and empty, because
                ' the query selects no taxation or transaction type. T10 stays empty even for
                ' "UnReg" rows.
                insertfields.Add(New SqlFormatter.StringPair("T8", SqlFormatter.QuoteSqlString("Y")))
                insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("Regular B2B")))
                insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("")))

                ' No vchcode or series is selected for these rows, so V1 and V2 are 0.
                insertfields.Add(New SqlFormatter.StringPair("V1", CDbl(0)))
                insertfields.Add(New SqlFormatter.StringPair("V2", CDbl(0)))
                ' V3 is derived from TranType. TranType 1 gives 9; TranType 2 gives 17 when
                ' TaxableAmt is positive and 3 when it is zero or negative, so a TaxableAmt of 0
                ' yields 3.
                If Rs.Fields("TranType").Value = 1 Then
                    insertfields.Add(New SqlFormatter.StringPair("V3", CDbl(9)))
                Else
                    If Rs.Fields("TaxableAmt").Value > 0 Then
                        insertfields.Add(New SqlFormatter.StringPair("V3", CDbl(17)))
                    Else
                        insertfields.Add(New SqlFormatter.StringPair("V3", CDbl(3)))
                    End If

                End If


                ' V4 is the master1 code found by GSTIN, or 0 if none was found; V5 and V6 are 0.
                insertfields.Add(New SqlFormatter.StringPair("V4", CDbl(pcode)))
                insertfields.Add(New SqlFormatter.StringPair("V5", CDbl(0)))
                insertfields.Add(New SqlFormatter.StringPair("V6", CDbl(0)))

                ' As in the first pass, V7 is the absolute tax rate.
                If Rs.Fields("taxrate").Value < 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value * -1)))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value)))
                End If
                insertfields.Add(New SqlFormatter.StringPair("V8", CDbl(dealertype)))
                insertfields.Add(New SqlFormatter.StringPair("V9", CDbl(POS1)))
                ' V10 here is the matched RecType 1 total, written on every matching adjustment
                ' row, with no once-per-invoice rule.
                insertfields.Add(New SqlFormatter.StringPair("V10", CDbl(billamt)))
                ' V11 to V15 are the row's own amounts with their signs; unlike the first pass, no
                ' sign change depends on V3.
                insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V12", CDbl(Rs.Fields("IGST").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V13", CDbl(Rs.Fields("CGST").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V14", CDbl(Rs.Fields("SGST").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V15", CDbl(Rs.Fields("Cess").Value)))
                ' V16 = 2 tags rows from this adjustment pass.
                insertfields.Add(New SqlFormatter.StringPair("V16", CDbl(2)))
                ' V17 is inferred: 0 when IGST is exactly zero and 1 otherwise, so a row with IGST
                ' 54 is stored as 1.
                If Rs.Fields("IGST").Value = 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("V17", CDbl(0)))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("V17", CDbl(1)))
                End If


                insertquery = ""
                ' This is the same two-loop statement build as the first pass. All three passes
                ' insert the same 28 columns in the same order, so a new column must be added to
                ' each.
                insertquery = " INSERT INTO ReportLoadData ("
                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Key
                    FI = Nothing
                Next
                insertquery = insertquery & ") values ( "

                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Value
                    FI = Nothing
                Next
                insertquery = insertquery & " )"

                ' One INSERT is run per adjustment row.
                AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(insertquery, 1)
                Rs.MoveNext()
            Loop
        End If


        'B2C

        Dim fromMonth As Integer
        Dim toMonth As Integer

        ' The month numbers for the two filter values bound the last pass; unlike the earlier
        ' passes, it does not use wFilter.
        fromMonth = StockValuationReport.GetMonthNumber(ReportFilters(0))
        toMonth = StockValuationReport.GetMonthNumber(ReportFilters(1))

        s = "select Rectype,Trantype,Month,pos,taxrate,TaxableAmt,cgst,sgst,igst,cess"
        ' This reads RecType 2, TranType 6 rows whose Month lies in the inclusive range. If
        ' fromMonth is greater than toMonth, the condition matches no rows.
        s = s & " from GSTR1Summary where RecType =2 and TranType =6 and  Month >= " & fromMonth & " and  Month <= " & toMonth & " "

        Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
        ' Progress restarts at 1 for this pass.
        ProgressCounter = 1
        ' pcode1 stays 0 for every row, because this query selects no party column.
        Dim pcode1 As Long = 0
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                PrgressBar.Value = ProgressCounter / Rs.RecordCount * 100
                ProgressCounter += 1
                gstnno = ""
                pname = ""
                POS = ""
                POS1 = 0
                dealertype = 0
                ' Each row is written as an unregistered "Tax" row with AutoValue "B2C", a value
                ' distinct from the first pass's "b2bB2C".
                invxtype = "Tax"
                AutoValue = "B2C"
                pcode1 = 0

                ' A null pos keeps POS1 at 0; otherwise Val turns the stored value into a number.
                If Not IsDBNull(Rs.Fields("pos").Value) Then POS1 = Val(Rs.Fields("pos").Value)
                pcode1 = 0

                ' This is the same master1 mastertype 56 lookup as the adjustment pass. Only the
                ' first returned row is checked, and no match leaves POS empty.
                s = "select top 1 name as PosName from master1 where mastertype=56 and v2=" & POS1 & ""
                MR1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
                If MR1.RecordCount > 0 Then
                    If Not IsDBNull(MR1.Fields("PosName").Value) Then POS = MR1.Fields("PosName").Value
                End If


                ' These rows carry no bill total, so V10 is 0, and region is fixed to "UnReg"
                ' without a dealer test.
                billamt = 0
                region = "UnReg"


                Dim insertquery As String = ""
                Dim insertfields As New List(Of SqlFormatter.StringPair)
                Dim k As Integer = 0

                ' The query selects a month rather than a date, so every row is dated with the
                ' Comp_BooksFrom_Roman value, formatted the same way as in the other passes.
                Dim d As String = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MMM-yyyy")
                insertfields.Add(New SqlFormatter.StringPair("Dated1", "#" & d & "#"))
                ' T1 is empty because no voucher number is selected, and T2 and T3 stay empty
                ' because there is no party.
                insertfields.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(Trim(""))))
                insertfields.Add(New SqlFormatter.StringPair("T2", SqlFormatter.QuoteSqlString(gstnno)))
                insertfields.Add(New SqlFormatter.StringPair("T3", SqlFormatter.QuoteSqlString(pname)))
                insertfields.Add(New SqlFormatter.StringPair("T4", SqlFormatter.QuoteSqlString(POS)))
                insertfields.Add(New SqlFormatter.StringPair("T5", SqlFormatter.QuoteSqlString(invxtype)))
                insertfields.Add(New SqlFormatter.StringPair("T6", SqlFormatter.QuoteSqlString(AutoValue)))
                insertfields.Add(New SqlFormatter.StringPair("T7", SqlFormatter.QuoteSqlString(region)))
                ' T8 is "Y" and T9 and T10 are empty for all month summary rows; T10 is not split
                ' into B2CS or B2CL here.
                insertfields.Add(New SqlFormatter.StringPair("T8", SqlFormatter.QuoteSqlString("Y")))
                insertfields.Add(New SqlFormatter.StringPair("T9", SqlFormatter.QuoteSqlString("")))
                insertfields.Add(New SqlFormatter.StringPair("T10", SqlFormatter.QuoteSqlString("")))

                ' V1 to V3 are 0, so V16 = 6 is what identifies these rows.
                insertfields.Add(New SqlFormatter.StringPair("V1", CDbl(0)))
                insertfields.Add(New SqlFormatter.StringPair("V2", CDbl(0)))
                insertfields.Add(New SqlFormatter.StringPair("V3", CDbl(0)))


                insertfields.Add(New SqlFormatter.StringPair("V4", CDbl(pcode1)))
                insertfields.Add(New SqlFormatter.StringPair("V5", CDbl(0)))
                insertfields.Add(New SqlFormatter.StringPair("V6", CDbl(0)))

                ' V7 is again the absolute tax rate.
                If Rs.Fields("taxrate").Value < 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value * -1)))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("V7", CDbl(Rs.Fields("taxrate").Value)))
                End If
                insertfields.Add(New SqlFormatter.StringPair("V8", CDbl(dealertype)))
                insertfields.Add(New SqlFormatter.StringPair("V9", CDbl(POS1)))
                insertfields.Add(New SqlFormatter.StringPair("V10", CDbl(billamt)))
                ' The amounts are copied as stored for the month, with their signs.
                insertfields.Add(New SqlFormatter.StringPair("V11", CDbl(Rs.Fields("TaxableAmt").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V12", CDbl(Rs.Fields("igst").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V13", CDbl(Rs.Fields("cgst").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V14", CDbl(Rs.Fields("sgst").Value)))
                insertfields.Add(New SqlFormatter.StringPair("V15", CDbl(Rs.Fields("Cess").Value)))
                ' V16 = 6 tags rows from this month summary pass.
                insertfields.Add(New SqlFormatter.StringPair("V16", CDbl(6)))

                ' V17 follows the same IGST rule as the adjustment pass: zero IGST gives 0, and
                ' anything else gives 1.
                If Rs.Fields("igst").Value = 0 Then
                    insertfields.Add(New SqlFormatter.StringPair("V17", CDbl(0)))
                Else
                    insertfields.Add(New SqlFormatter.StringPair("V17", CDbl(1)))
                End If
                insertquery = ""
                ' This is the same 28-column INSERT as in the other passes.
                insertquery = " INSERT INTO ReportLoadData ("
                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Key
                    FI = Nothing
                Next
                insertquery = insertquery & ") values ( "

                For k = 0 To insertfields.Count - 1
                    Dim FI As SqlFormatter.StringPair = insertfields(k)
                    If k > 0 Then insertquery = insertquery & ","
                    insertquery = insertquery & FI.Value
                    FI = Nothing
                Next
                insertquery = insertquery & " )"

                ' One INSERT is run per month summary row; after this loop, ReportLoadData holds
                ' the rows of all three passes.
                AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(insertquery, 1)
                Rs.MoveNext()
            Loop
        End If

    End Sub

End Class
