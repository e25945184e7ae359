' Seeds the Configuration2 table with its default rows. InsertDefaultMaster_Configuration2 sends
' one SQL statement at a time through ExecuteOnConnection, reusing a single string variable. Each
' row is first inserted with only its MasterCode and MasterType. One or more UPDATE statements
' filtered on both key columns then fill it in, so the insert for a pair has to run before its
' updates, or those updates match no row. Each update changes only the B, v/V or T columns it
' names and leaves the rest as the insert left them.
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.OleDb
Partial Public Class CreateCompDB
    ''' <summary>
    ''' Runs strictly in sequence with no branching or error handling of its own, so what happens
    ''' when a statement fails depends on ExecuteOnConnection. Calling it again on a table that
    ''' already holds these pairs issues the same inserts a second time.
    ''' </summary>
    Sub InsertDefaultMaster_Configuration2()

        Dim qry As String = ""
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (1,1)"
        ExecuteOnConnection(qry, 1)

        ' B columns here and below are set to -1, which is the integer Visual Basic gives for True
        ' (CInt(True) = -1); the v values are stored exactly as written.
        qry = "update Configuration2 set Name='',B1=-1,B6=-1,B43=-1,B66=-1,v4=6,v5=1394,v7=1,v8=1387,v9=1388,v10=1389 where  MasterCode=1 and MasterType=1 "
        ExecuteOnConnection(qry, 1)

        ' T3 through T8 get the same pair of labels three times, 'Comm.' followed by 'Voucher
        ' Level'.
        qry = "update Configuration2 set T3='Comm.' ,T4='Voucher Level',T5='Comm.',T6='Voucher Level',T7='Comm.',T8='Voucher Level'  where  MasterCode=1 and MasterType=1 "
        ExecuteOnConnection(qry, 1)

        ' Rows (2,2), (3,3) and (5,5) get no update and keep only their key values.
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (2,2)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (3,3)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (4,4)"
        ExecuteOnConnection(qry, 1)
        ' Row (4,4) is updated twice, V3 then V9; the two statements set different columns, so
        ' swapping them would give the same row.
        qry = "update Configuration2 set V3=50000 where  MasterCode=4 and MasterType=4 "
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set V9 = 2 where  MasterCode=4 and MasterType=4 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (5,5)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (6,6)"
        ExecuteOnConnection(qry, 1)
        ' Row (6,6) is filled by five updates in a row: one for B columns, two for v columns and
        ' two for T columns, all aimed at the same row.
        qry = "update Configuration2 set Name='',B1=-1,B17=-1,B19=-1,B32=-1,B38=-1,B59=-1,B64=-1,B69=-1,B73=-1,B77=-1,B81=-1,B94=-1,B85=-1,B89=-1 where  MasterCode=6 and MasterType=6 "
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set v1=3,v2=2,v3=0,v5=5,v6=5,v7=2,v8=2,v9=2,v10=2,v11=2,v33=1,v86=1 where  MasterCode=6 and MasterType=6 "
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set v25=1,v26=1,v27=1,v30=2,v31=2,v32=1,v35=0,v37=1,v38=4,v39=1,v40=1,v41=5,v43=9,v61=257,v69=1,V88=9 where  MasterCode=6 and MasterType=6 "
        ExecuteOnConnection(qry, 1)
        ' The labels 'Sale Price 1' to 'Sale Price 3' repeat in five groups: T2-T4, T5-T7,
        ' T11-T13, T15-T17 and T21-T23.
        qry = "update Configuration2 set T2='Sale Price 1',T3='Sale Price 2',T4='Sale Price 3',T5='Sale Price 1',T6='Sale Price 2',T7='Sale Price 3',T11='Sale Price 1',T12='Sale Price 2',T13='Sale Price 3',T15='Sale Price 1',T16='Sale Price 2',T17='Sale Price 3',T21='Sale Price 1',T22='Sale Price 2',T23='Sale Price 3' where  MasterCode=6 and MasterType=6 "
        ExecuteOnConnection(qry, 1)
        ' T10, T18 and T28 are written as quoted strings even though they hold numbers, matching
        ' how the other T columns are set.
        qry = "update Configuration2 set T10='30',T18='0',T28='0',T34='Narration' where  MasterCode=6 and MasterType=6 "
        ExecuteOnConnection(qry, 1)
        ' MasterCode 6 also gets rows under MasterType 5, 4 and 3, so a filter on MasterCode alone
        ' would hit four rows; that is why every update names both keys.
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (6,5)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v5=1451,V28=2,B46=-1,B52=-1,B48=-1,B2=-1,B9=-1,B18=-1,B27=-1,B37=-1,T1='Default',T26='Default' where  MasterCode=6 and MasterType=5 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (6,4)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',B14=-1,B24=-1,B63=-1,B77=-1,B78=-1 where  MasterCode=6 and MasterType=4 "
        ExecuteOnConnection(qry, 1)
        ' This second update on (6,4) adds more B flags and keeps those set by the statement just
        ' above.
        qry = "update Configuration2 set B88=-1,B90=-1,B94=-1,B95=-1,B96=-1,B97=-1,B98=-1 where  MasterCode=6 and MasterType=4 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (6,3)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',B1=-1,B8=-1,B26=-1,B36=-1,B43=-1,B48=-1,B52=-1,B53=-1,B58=-1 where  MasterCode=6 and MasterType=3 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (7,7)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v1=1,v2= 1,v7=1,v8=0,v9=0,v10=1,v11=1,v12=1,v13=1,v14=10000,v15=200000,v17=1,v18=1,v20=1,v21=5000000,v22=1,v23=1,v24=1,v25=1,v27=1,v28=1,v29=1,v30=1 where  MasterCode=7 and MasterType=7 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (9,9)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v2=65,v3=60,v4=0.25,v5=0.25,v6=100,v7=100,v8=0.25,T2='Window' where  MasterCode=9 and MasterType=9 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (10,10)"
        ExecuteOnConnection(qry, 1)
        ' Rows (10,10) and (11,11) receive identical values; v2 to v11 rise in adjacent pairs
        ' 0/30, 31/60, 61/90, 91/120 and 121/150.
        qry = "update Configuration2 set Name='',v1=5,v2=0,v3=30,v4=31,v5=60,v6=61,v7=90,v8=91,v9=120,v10=121,v11=150 where  MasterCode=10 and MasterType=10 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (11,11)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v1=5,v2=0,v3=30,v4=31,v5=60,v6=61,v7=90,v8=91,v9=120,v10=121,v11=150 where  MasterCode=11 and MasterType=11 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (12,12)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v1=10,T1='Verdana' where  MasterCode=12 and MasterType=12 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (13,13)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',v2=1,v3=1,v5=1,v8=1,v9=1,v10=1,V11=1,v12=1,B1=-1,B3=-1,B4=-1 where  MasterCode=13 and MasterType=13 "
        ExecuteOnConnection(qry, 1)
        ' Rows (14,14), (16,16), (17,17) and (18,18) are inserted without any update.
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (14,14)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (15,15)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',V1=120,V2=120,V3=16,V4=64,V5=64,V6=64 where  MasterCode=15 and MasterType=15 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (16,16)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (17,17)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (18,18)"
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (19,19)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',V1=100,V2=15,V3=0,V4=261,V5=1,v11=261,v12=1,T1='-',T4='-' where  MasterCode=19 and MasterType=19 "
        ExecuteOnConnection(qry, 1)
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (20,20)"
        ExecuteOnConnection(qry, 1)
        qry = "update Configuration2 set Name='',B1=-1,B2=-1,B3=-1,B6=-1,B11=-1,B12=-1,B13=-1,B16=-1 where  MasterCode=20 and MasterType=20 "
        ExecuteOnConnection(qry, 1)
        ' The last row, (101,101), breaks the consecutive numbering and gets keys only; the blank
        ' line before its ExecuteOnConnection call does not stop that call from running.
        qry = "Insert into Configuration2 (MasterCode,MasterType) values (101,101)"

        ExecuteOnConnection(qry, 1)

    End Sub
End Class
