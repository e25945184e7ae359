' Seeds the MasterTDSConfig table with a fixed grid of default rows for one starting fiscal year.
' There are twelve MasterCode groups, 1396 through 1404 and then 1567, 1568 and 1569, and each
' group has ten rows numbered SNo 1 to 10. Every row is built as a literal INSERT string and
' passed to ExecuteOnConnection, one statement per call, in the order written. Within a group only
' SNo and PayeeCategory change, except for one row in group 1399. ThreasHoldLimit, TDSWithPAN and
' TDSWithoutPAN are set per group, and Surcharge, NepaliDate and NepaliFY are the same in all 120
' rows. The caller's StartFYear is the only input and lands in the Dated column of every row.
Imports System.Data.SqlClient
Partial Public Class CreateCompDB

    ''' <summary>
    ''' StartFYear is concatenated into every statement as raw text, without added quotes, so it
    ''' must already be a literal the Dated column accepts. For example, StartFYear = "N" gives
    ''' VALUES (1396,N,1,2,15000,5,20,0,'','') for the first row. An empty string leaves two
    ''' adjacent commas, and the server cannot parse that statement. Nothing is checked beforehand
    ''' and nothing is returned. A second call sends all 120 statements again, and whether the
    ''' duplicates are refused depends only on the table's own constraints.
    ''' </summary>
    Public Sub InsertDefaultTDS_Config(ByVal StartFYear As String)
        ' The per-group values (ThreasHoldLimit / TDSWithPAN / TDSWithoutPAN) are: 1396
        ' 15000/5/20, 1397 30000/1/20, 1398 30000/2/20, 1399 30000/2/20 except SNo 1 at
        ' 30000/1/20, 1400 30000/10/20, 1401 10000/10/20, 1402 5000/10/20, 1403 180000/10/20, 1404
        ' 180000/2/20, 1567 30000/10/20, 1568 30000/2/20 and 1569 5000000/0.1/5. The single SQL
        ' variable is overwritten whole before each call, so no text from one row carries into the
        ' next.
        Dim SQL As String = ""
        ' The column list fixes the position of each value that follows: MasterCode, Dated, SNo,
        ' PayeeCategory, ThreasHoldLimit, TDSWithPAN, TDSWithoutPAN, Surcharge, NepaliDate,
        ' NepaliFY. Any edit to a VALUES list must keep that order. Group 1396 is the only group
        ' with a limit of 15000 and the only one with TDSWithPAN 5.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",1,2,15000,5,20,0,'','')"
        ' Each call passes one complete statement and the constant second argument 1, which every
        ' call in this method uses. Because the call stands as a statement, any value
        ' ExecuteOnConnection returns is discarded here. The method has no Try block and opens no
        ' transaction of its own. If a call fails part-way through, ExecuteOnConnection's handling
        ' of that failure alone decides whether the remaining rows are sent.
        ExecuteOnConnection(SQL, 1)
        ' SNo counts from 1 to 10 within each MasterCode, while PayeeCategory follows its own
        ' fixed order: 2, 3, 0, 6, 9, 1, 8, 7, 4, 10. Every group repeats the same pairing, so SNo
        ' 2 carries category 3 and SNo 9 carries category 4 in all twelve groups.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",2,3,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' Category 0 sits at SNo 3 in every group. Each group uses the categories 0, 1, 2, 3, 4,
        ' 6, 7, 8, 9 and 10 exactly once, so the value 5 never appears in any row this method
        ' writes.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",3,0,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",4,6,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' Row order within a group follows SNo, not PayeeCategory. Category 9 is written fifth and
        ' category 1 sixth, so sorting the seeded rows by category does not reproduce the
        ' insertion order.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",5,9,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",6,1,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' Surcharge is 0 in this row and in every other row of the method, across all twelve
        ' groups and including group 1569, whose other rate values differ from the rest.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",7,8,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' NepaliDate and NepaliFY are the only values written as quoted string literals ('' each).
        ' Every other value is a bare number, apart from whatever text the caller supplies in
        ' StartFYear.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",8,7,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' All rows share the same Dated value, taken from the single StartFYear argument. In this
        ' seed data, rows are therefore told apart only by MasterCode, SNo and PayeeCategory,
        ' never by Dated.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",9,4,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' SNo 10 with category 10 closes group 1396. In every group this is the only row whose SNo
        ' and PayeeCategory hold the same number.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1396," & StartFYear & ",10,10,15000,5,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1397 doubles the limit to 30000 and lowers TDSWithPAN to 1, while TDSWithoutPAN
        ' stays at 20. For example, SNo 1 changes from (1396, 15000, 5, 20) in the previous group
        ' to (1397, 30000, 1, 20) here, and SNo and category stay as they were.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",1,2,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' The column is spelled ThreasHoldLimit in every one of the 120 statements. A correction
        ' to the spelling has to be applied to all of them at once, or the uncorrected statements
        ' will name a column that no longer matches.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",2,3,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",3,0,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",4,6,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",5,9,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",6,1,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",7,8,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",8,7,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",9,4,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' Group 1397 ends here with SNo 10 and category 10 at 30000/1/20. It is the only group
        ' where all ten rows use TDSWithPAN 1.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1397," & StartFYear & ",10,10,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1398 keeps the 30000 limit and sets TDSWithPAN to 2 for all ten rows. Group 1568
        ' uses the same 30000/2/20 values row for row, so the two groups differ only in
        ' MasterCode.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",1,2,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",2,3,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",3,0,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",4,6,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",5,9,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",6,1,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",7,8,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",8,7,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",9,4,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1398," & StartFYear & ",10,10,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1399 is the one group whose rows are not uniform. SNo 1, category 2, gets
        ' TDSWithPAN 1 as in group 1397. SNo 2 to 10 get 2 as in group 1398. A bulk edit of this
        ' group has to account for that one row.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",1,2,30000,1,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' From this row to the end of the group, the values match group 1398 row for row, with
        ' only MasterCode differing.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",2,3,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",3,0,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",4,6,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",5,9,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",6,1,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",7,8,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",8,7,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",9,4,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1399," & StartFYear & ",10,10,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1400 keeps the 30000 limit and raises TDSWithPAN to 10, with TDSWithoutPAN still
        ' 20. Group 1567 has the identical 30000/10/20 values, so these two groups also differ
        ' only by MasterCode.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",1,2,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",2,3,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",3,0,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",4,6,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",5,9,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",6,1,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",7,8,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",8,7,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",9,4,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' Group 1400 ends with category 10 at 30000/10/20. Every group from here to 1403 keeps
        ' TDSWithPAN at 10 while the limit changes.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1400," & StartFYear & ",10,10,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1401 lowers the limit to 10000, a value no other group uses, and keeps TDSWithPAN
        ' 10 and TDSWithoutPAN 20.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",1,2,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",2,3,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",3,0,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",4,6,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",5,9,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",6,1,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",7,8,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",8,7,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",9,4,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1401," & StartFYear & ",10,10,10000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1402 uses the smallest limit in the method, 5000, again with 10 and 20. Its ten
        ' rows are written as a run of three, a blank line, and a run of seven, but the SNo and
        ' category sequence continues unbroken across the gap.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",1,2,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",2,3,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",3,0,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' The second part of group 1402 resumes at SNo 4 with category 6. The break after SNo 3
        ' recurs in every group from here on and has no effect on the values written.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",4,6,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",5,9,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",6,1,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",7,8,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",8,7,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",9,4,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1402," & StartFYear & ",10,10,5000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1403 raises the limit to 180000 with TDSWithPAN 10. Group 1404 keeps the same
        ' 180000 limit, so across those two groups only TDSWithPAN (10 versus 2) and MasterCode
        ' change.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",1,2,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",2,3,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",3,0,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Rows 4 to 10 of group 1403 continue the same category order. Category 6 always follows
        ' category 0 in each group.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",4,6,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",5,9,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",6,1,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",7,8,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",8,7,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",9,4,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1403," & StartFYear & ",10,10,180000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1404 pairs the 180000 limit with TDSWithPAN 2. It is the only group that combines
        ' 180000 with a TDSWithPAN other than 10.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",1,2,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",2,3,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",3,0,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",4,6,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",5,9,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",6,1,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",7,8,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",8,7,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",9,4,180000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1404," & StartFYear & ",10,10,180000,2,20,0,'','')"
        ' Group 1404 ends here. TDSWithoutPAN has been 20 in every row so far and stays 20 through
        ' group 1568. Only group 1569 changes it.
        ExecuteOnConnection(SQL, 1)

        ' MasterCode jumps from 1404 to 1567 at this point. The codes are literal constants in
        ' each statement, not computed, so nothing in this method depends on their being
        ' consecutive.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",1,2,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",2,3,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",3,0,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' The second part of group 1567 repeats group 1400's values exactly: 30000, 10 and 20 for
        ' SNo 4 to 10.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",4,6,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",5,9,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",6,1,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",7,8,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",8,7,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",9,4,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1567," & StartFYear & ",10,10,30000,10,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1568 returns to TDSWithPAN 2 with the 30000 limit. Its rows are identical to group
        ' 1398's apart from MasterCode.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",1,2,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",2,3,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",3,0,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",4,6,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",5,9,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",6,1,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",7,8,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",8,7,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",9,4,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1568," & StartFYear & ",10,10,30000,2,20,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Group 1569 stands apart from the rest. Its limit is 5000000, its TDSWithPAN is the
        ' fractional literal 0.1, and its TDSWithoutPAN is 5 instead of 20. Because 0.1 is written
        ' as a bare decimal, the value stored depends on the declared type of the TDSWithPAN
        ' column, which this method does not set.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",1,2,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",2,3,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",3,0,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)

        ' Rows 4 to 10 of group 1569 keep the 5000000/0.1/5 values. No other group has a
        ' TDSWithPAN below 1 or a TDSWithoutPAN other than 20.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",4,6,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",5,9,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",6,1,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",7,8,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",8,7,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",9,4,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
        ' This is the last statement: twelve groups of ten give 120 INSERTs in total. A new group
        ' added in the same style needs all ten rows with this SNo–category pairing to stay shaped
        ' like the others.
        SQL = " INSERT INTO MasterTDSConfig ([MasterCode],[Dated],[SNo],[PayeeCategory],[ThreasHoldLimit],[TDSWithPAN],[TDSWithoutPAN],[Surcharge],[NepaliDate],[NepaliFY]) VALUES (1569," & StartFYear & ",10,10,5000000,0.1,5,0,'','')"
        ExecuteOnConnection(SQL, 1)
    End Sub
End Class
