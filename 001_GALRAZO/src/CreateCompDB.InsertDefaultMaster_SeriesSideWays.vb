' Seeds the SeriesSideWays table with a fixed default layout by running 140 literal INSERT
' statements through ExecuteOnConnection, one call per row. The rows come in blocks of ten per
' Code value, fourteen Codes in all. Every block has the same shape: four SideWayType 0 rows, two
' SideWayType 1 rows and four SideWayType 2 rows, with Srno restarting at 1 inside each type.
' Blocks differ only in their Code and in whether rows 3 and 4 of type 2 name the purchase-rate or
' the sale-rate Particulars. Each statement stands alone: nothing is read back and no value
' carries from one insert to the next.
Imports System.Data.OleDb
Partial Public Class CreateCompDB


#Region "Insert Default Data Into Master (SeriesSideWays)"
    ''' <summary>
    ''' Writes the default rows in source order, with no loop, lookup or parameter. It needs an
    ''' existing SeriesSideWays table with the five bracketed columns, plus whatever connection
    ''' ExecuteOnConnection uses, ready before the call. It does not check for rows already present,
    ''' so whether a second call adds duplicates or fails depends on the table's keys. There is no
    ''' Try block here, so an exception from any ExecuteOnConnection call leaves this method at that
    ''' point, and none of the later statements run.
    ''' </summary>
    Public Sub InsertDefaultMaster_SeriesSideWays()
        ' One string is reused for every statement. Each assignment replaces it with a complete
        ' INSERT before it is executed, so the empty starting value is never sent.
        Dim Sstr As String = ""

        ' Sale Invoice Statistics
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Each statement is executed right after it is built, always with the same second
        ' argument, 1. The count is therefore one call per row: 14 Codes × (4 + 2 + 4) rows = 140
        ' calls in total.
        ExecuteOnConnection(Sstr, 1)

        ' Within SideWayType 0, Srno runs 1 to 4. The four Particulars end in _Prev and always
        ' carry the same four Captions in every block, so changing one caption means editing it in
        ' all fourteen blocks.
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        ' The last type-0 row closes the group at Srno 4. The next insert moves to type 1 and
        ' starts its numbering again, so Srno is unique only within a (Code, SideWayType) pair,
        ' not across a whole Code.
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        ' SideWayType 1 holds just two rows, balance and ageing, numbered 1 and 2. For Code 251
        ' the pairs used so far are (0,1) to (0,4), and now (1,1).
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        ' Ageing is the second and last type-1 row in every block. No Code in this method has a
        ' third type-1 row.
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        ' SideWayType 2 restarts at Srno 1 and holds four rows. The first two, the two stock
        ' Particulars, are identical in every block. Their Captions contain parentheses and a
        ' period inside the quoted literal, which needs no escaping in SQL.
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        ' Rows 3 and 4 of type 2 are the only rows that vary between blocks. Code 251 uses the
        ' purchase-rate pair. Across the method that pair goes to 251, 1527, 259, 1529, 270, 262
        ' and 253, and the sale-rate pair goes to the other seven Codes.
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (251,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ' This closes Code 251's block at ten rows. An apostrophe added to any Caption literal
        ' would have to be doubled inside the SQL string, because the values are embedded directly
        ' rather than passed as parameters.
        ExecuteOnConnection(Sstr, 1)


        '''---------------------------------
        '''   Item Million Code := 1527
        '''---------------------------------
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 1527's block copies Code 251's ten rows exactly, including the purchase-rate pair
        ' at type 2 rows 3 and 4. Only the Code value differs.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,1, 1,'Current_Balance','Party Balance')"
        ' The type-1 balance row for 1527 repeats 251's Particular and Caption unchanged.
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' As in 251, rows 3 and 4 of type 2 for 1527 use the purchase-rate Particulars.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1527,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Sale Return Statistics
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 252 starts a block whose first eight rows match 251's. It departs from 251 only at
        ' type 2, rows 3 and 4.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' From here Code 252 takes the sale-rate pair. Last_Sale_Rate_Same_Party is captioned
        ' 'Last Sale Price Same Party', matching the Price/Rate wording of the purchase pair.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (252,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ' Last_Sale_Rate ends Code 252's block at ten rows.
        ExecuteOnConnection(Sstr, 1)

        '''---------------------------------
        '''   Item Million Code := 1528
        '''---------------------------------
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 1528's block copies 252's ten rows, sale-rate pair included. Only the Code value
        ' differs.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' As in 252, Code 1528 uses the sale-rate pair for rows 3 and 4 of type 2.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1528,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Purchase Invoice Statistics
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 258 begins another ten-row block of the same shape. Its type-2 rows 3 and 4 use the
        ' sale-rate pair, unlike Codes 251 and 259.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' This is the sale-rate pair for Code 258. The Particular text is the only thing that
        ' separates it from the purchase pair, so swapping the pair for a Code means replacing
        ' just these two literals.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (258,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        '''---------------------------------
        '''   Item Million Code := 1526
        '''---------------------------------
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 1526's block copies 258's ten rows, sale-rate pair included.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' For Code 1526, rows 3 and 4 of type 2 match 258's sale-rate Particulars.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1526,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Purchase Return Statistics
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 259 begins a block that uses the purchase-rate pair at type 2, rows 3 and 4, the
        ' same as 251.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' This is the purchase-rate pair for Code 259, identical in text to the pair written for
        ' 251.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (259,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        '''---------------------------------
        '''   Item Million Code := 1529
        '''---------------------------------

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 1529's block copies 259's ten rows, purchase-rate pair included.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' For Code 1529, rows 3 and 4 of type 2 take the purchase-rate Particulars, as 259 does.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (1529,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Receipt Voucher Statistics
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 269 begins a block of the same shape. Its type-2 rows 3 and 4 use the sale-rate
        ' pair.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' These are Code 269's sale-rate rows, Srno 3 and 4 under SideWayType 2.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (269,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        '''-------------------------------
        '''   Sundry Debtor Code := 261 
        '''------------------------------
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 261's block has the same ten rows, and its type-2 rows 3 and 4 use the sale-rate
        ' pair. The lack of blank lines between its statements does not change what is executed.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,1, 1,'Current_Balance','Party Balance')"
        ' Code 261's type-1 rows follow straight after type 0, and Srno restarts at 1 as in every
        ' other block.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' These are Code 261's sale-rate rows, the same text as for 269.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (261,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)
        '''-------------------------------
        ''' Sundry Creditor Code := 260 
        '''------------------------------
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 260's block is a row-for-row copy of 261's, sale-rate pair included, with only the
        ' Code value changed.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,2, 3,'Last_Sale_Rate_Same_Party','Last Sale Price Same Party')"
        ' These are Code 260's sale-rate rows, which make it the last of the seven Codes given the
        ' sale-rate pair.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (260,2, 4,'Last_Sale_Rate','Last Sale Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Item Code := 270
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 270 begins a block whose type-2 rows 3 and 4 use the purchase-rate pair.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' This is the purchase-rate pair for Code 270, the same two Particulars and Captions as
        ' for 251.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (270,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Sale Account Code := 262
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 262's block has the same shape, and its type-2 rows 3 and 4 use the purchase-rate
        ' pair.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' These are Code 262's purchase-rate rows, Srno 3 and 4 under SideWayType 2.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (262,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ExecuteOnConnection(Sstr, 1)

        ' Purchase Account Code := 253
        '-----------------------   
        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,0, 1,'Voucher_No_Prev','Last Bill No')"
        ' Code 253's block is the fourteenth and final one, and it uses the purchase-rate pair.
        ' Adding another Code would mean appending ten more statements of this shape, with Srno
        ' restarting at 1 in each SideWayType group.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,0, 2,'Voucher_Date_Prev','Last Bill Date')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,0, 3,'Voucher_Party_Name_Prev','Last Bill Party')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,0, 4,'Amount_Grand_Total_Prev','Last Bill Amount')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,1, 1,'Current_Balance','Party Balance')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,1, 2,'Ageing','Party Bills Ageing')"
        ExecuteOnConnection(Sstr, 1)




        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,2, 1,'Current_Stock_All_MC','Stock (All MC)')"
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,2, 2,'Current_Stock_Vch_MC','Stock (Vch. MC)')"
        ExecuteOnConnection(Sstr, 1)


        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,2, 3,'Last_Purchase_Rate_Same_Party','Last Purchase Price Same Party')"
        ' Code 253's purchase-rate pair brings the purchase-pair Codes to seven, the same count as
        ' the sale-pair Codes.
        ExecuteOnConnection(Sstr, 1)

        Sstr = " INSERT INTO SeriesSideWays ([Code],[SideWayType],[Srno],[Particular],[Caption]) VALUES (253,2, 4,'Last_Purchase_Rate','Last Purchase Rate Billed')"
        ' This is the 140th and last insert. Nothing runs after it in this method, so any work
        ' that must follow the seeding is left to the caller.
        ExecuteOnConnection(Sstr, 1)
        '  End -  Series - Sideways 

    End Sub
#End Region

End Class
