' Fills the MasterHelp table with a fixed set of rows. It builds one literal INSERT statement at a
' time and passes each one to ExecuteOnConnection with 1 as the second argument. Every row sets
' the same eight columns: a numeric Mastercode and Mastertype, and a comma-separated MC1 list that
' starts with -1 and ends with -10. The five values after MC1 are the same in every statement: 0,
' '', '-1,-10', 0 and ''. The rows are grouped by Mastertype and run straight down the method with
' no branches or loops, sharing only one String variable. Option Strict Off allows late binding
' and implicit narrowing conversions anywhere in the file, though this method only assigns String
' values.
Option Strict Off
Option Explicit On

Partial Public Class CreateCompDB

    ''' <summary>
    ''' Runs every insert unconditionally, in the order written, and reads nothing from MasterHelp
    ''' first, so the table must already exist with these eight columns. Whether a second call adds
    ''' duplicate rows or fails on an existing key depends on constraints defined outside this
    ''' method. Nothing here catches exceptions, so if ExecuteOnConnection throws, the remaining
    ''' statements are skipped. This method opens no transaction of its own, so it does not undo
    ''' rows that were already sent.
    ''' </summary>
    Public Sub InsertDefaultMasterHelp()
        ' One variable holds each statement in turn. The empty starting value is replaced before
        ' its first use. Each later assignment overwrites the whole text rather than appending to
        ' it, so every call receives exactly one INSERT.
        Dim Sql As String = ""
        ' Because the eight columns are named explicitly, any other MasterHelp column takes its
        ' default or NULL, and the values must follow this exact order. MC1 is a quoted string, so
        ' the database stores the whole comma list as one text value and does not check the
        ' numbers inside it against other rows. In this first block the list is -1, one varying
        ' value, the run 1284,1048,1000 twice, then -10. That gives 1 + 1 + 3 + 3 + 1 = 9 entries;
        ' for Mastercode 1 the varying value is 111.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1,2,'-1,111,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ' Every value is a literal, so the statement text is complete before this call. The second
        ' argument is 1 in every call in the method, so all rows take the same ExecuteOnConnection
        ' path.
        ExecuteOnConnection(Sql, 1)
        ' Mastercodes 1 to 5 all have Mastertype 2 and differ only in the second MC1 entry: 111,
        ' 108, 115, 123 and 122 in that order.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(2,2,'-1,108,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ' The list for Mastercode 2 has 108 in second place. No Mastertype 1 row with code 108 is
        ' inserted anywhere in this method, unlike 111, 115, 122 and 123.
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(3,2,'-1,115,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(4,2,'-1,123,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' Mastercode 5 closes the first group with 122. The gap in codes from 6 to 1078 is not
        ' filled by this method.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(5,2,'-1,122,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' A second run of Mastertype 2 rows starts at 1079 and continues without a gap. From 1079
        ' to 1111 the lists keep the nine-entry shape used for codes 1 to 5. Most of them have 125
        ' as the second entry; the exceptions are 117, 104, 113, 119 and 127.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1079,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1080,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1081,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1082,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1083 and 1084 break the 125 pattern with 117 and 104. MC1 is plain text, so changing one
        ' of these numbers only changes this row's stored string and does not touch any other row.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1083,2,'-1,117,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1084,2,'-1,104,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1085 and 1086 store identical MC1 lists, which is allowed because nothing here requires
        ' MC1 to be unique.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1085,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1086,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1087 uses 104, the same second entry as 1084. 1093, 1096 and 1099 below use it too, so
        ' five rows in this run share that list.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1087,2,'-1,104,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1088,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1089,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1090,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1091 is the only row in this run with 113. The Mastertype 1 row with Mastercode 113 is
        ' inserted further down, after this statement. When this row is written, this method has
        ' not yet added any row with that code.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1091,2,'-1,113,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1092,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1093,2,'-1,104,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1094,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1095,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1096 and 1099 repeat the 104 list.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1096,2,'-1,104,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1097,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1098,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)


        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1099,2,'-1,104,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1100 to 1103 all repeat the 125 list unchanged.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1100,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1101,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1102,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1103,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)


        ' 1104 is the only row in the run with 119, and 1110 below is the only one with 127. Both
        ' values also appear later as Mastercodes of Mastertype 1 rows.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1104,2,'-1,119,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The blank lines around 1105 to 1109 only separate the text. Each statement still runs as
        ' its own call with the same 125 list as its neighbours.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1105,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1106,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1107,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1108,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1109,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The continuation lines end with " & _", so each statement is one string made of two
        ' concatenated literals. The space at the end of the first literal keeps the column list
        ' and the values keyword apart.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1110,2,'-1,127,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1111 is the last row that uses the nine-entry list with a single 1048 in each run.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1111,2,'-1,125,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        'for location
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1112,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ' From 1112 onward most lists use a longer form: -1, 118, the run 1284,1048,1048,1000
        ' twice, then 1386 and -10. For 1112 that gives 1 + 1 + 4 + 4 + 1 + 1 = 12 entries, three
        ' more than the nine of 1111.
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1113,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1114 does not follow its neighbours. It keeps the nine-entry list with one 1048 per run
        ' and no 1386, and 1119 below does the same. Code that reads MC1 therefore cannot assume
        ' every row in this block has the same length.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1114,2,'-1,118,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1115,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1116,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1117,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1118,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1119 is the second short-form row inside the 118 block. Its list matches 1114 exactly.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1119,2,'-1,118,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1120 to 1126 return to the twelve-entry list with 118.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1120,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1121,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1122,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1123,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1124,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1125,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1126,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' At 1127 the second entry changes from 118 to 102, while the rest of the list stays in
        ' the long form. 1129 is also long, but 1128 and 1130 to 1135 use the nine-entry form with
        ' 102. The two forms alternate here before the short form settles in.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1127,2,'-1,102,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1128,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1129,2,'-1,102,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1130,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1131,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1132,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1133 to 1135 finish the 102 rows in the short form.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1133,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1134,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(1135,2,'-1,102,1284,1048,1000,1284,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1136 to 1144 add one more value after 1386, and it rises by one with each code. 1136 has
        ' 1396 and 1137 has 1397, up to 1404 for 1144. Each value is its Mastercode plus 260, for
        ' example 1136 + 260 = 1396, and these lists have 13 entries.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1136,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1396,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1137,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1397,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1138,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1398,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                    "values(1139,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1399,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' The uneven indentation of these continuation lines does not change the strings, because
        ' only the text between the quotes is concatenated and sent.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                            "values(1140,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1400,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                    "values(1141,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1401,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                            "values(1142,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1402,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                         "values(1143,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1403,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                       "values(1144,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,1404,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1145 returns to the twelve-entry form without the extra value.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1145,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1146 keeps the doubled 1048 runs but leaves out 1386, which gives eleven entries: -1,
        ' 118, four, four, then -10. 1147 and 1148 put 1386 back.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1146,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(1147,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(1148,2,'-1,118,1284,1048,1048,1000,1284,1048,1048,1000,1386,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)


        ' 1394 stands apart from the numbered run. After 1284,1048,1048,1000, its second run has
        ' no 1284 and is followed by 1281 twice, for twelve entries in all. The repeated 1281 is
        ' stored exactly as written, because nothing here removes duplicates from the list.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(1394,2,'-1,125,1284,1048,1048,1000,1048,1048,1000,1281,1281,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        'Group Level
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(111,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ' These Mastertype 1 rows use a three-entry MC1 of -1, one value and -10, and that value
        ' is 101, 102, 103, 106 or 109. Their Mastercodes 111 to 129 match the second entries of
        ' many Mastertype 2 lists above, such as 111 for Mastercode 1 and 125 for most of 1079 to
        ' 1111. The type 2 rows are written first, so nothing in this method relies on the row
        ' named in a list already existing.
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(112,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 111 to 116 all carry 102, and 117 to 119 carry 103.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                "values(113,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(114,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(115,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                  "values(116,1,'-1,102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(117,1,'-1,103,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(118,1,'-1,103,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(119,1,'-1,103,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 120, 121 and 128 carry 106. 122 to 127 carry 109, and 129 alone carries 101.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(120,1,'-1,106,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(121,1,'-1,106,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
              "values(122,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' These codes are not inserted in numeric order: 125, 126 and 129 come before 123, 124,
        ' 127 and 128. SQL does not define row order without ORDER BY, so later reads should not
        ' depend on the order of these statements.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(125,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(126,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(129,1,'-1,101,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 123 and 124 fill the gap left above. After this point each code from 111 to 129 has been
        ' inserted exactly once.
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
               "values(123,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(124,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(127,1,'-1,109,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = " INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(128,1,'-1,106,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1395 is the only row with Mastertype 130. Its MC1 holds 201, which is the Mastercode of
        ' the Mastertype 11 row inserted further down. From here on the statements start with
        ' INSERT and no leading space; the server accepts either form.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(1395,130,'-1,201,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)


        ' The Mastertype 9 rows use each Mastercode from 1158 to 1172 exactly once, in mixed
        ' order. Their lists hold one or two values between -1 and -10. 1158 and 1159 repeat 1102,
        ' and 1160 repeats 1092, so splitting MC1 on commas gives a duplicate entry for these
        ' three rows.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
           "values(1159,9,'-1,1102,1102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1158,9,'-1,1102,1102,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
           "values(1160,9,'-1,1092,1092,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1163 pairs 1117 with 1112, and 1162 pairs 1118 with 1113. In each pair the first value
        ' is 5 more than the second.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(1163,9,'-1,1117,1112,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(1162,9,'-1,1118,1113,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1161 holds the single value 4, which gives a three-entry list like the Mastertype 1
        ' rows.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(1161,9,'-1,4,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1165 pairs 1120 with 1115 and 1164 pairs 1119 with 1114. Both keep the difference of 5
        ' seen in 1162 and 1163.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1165,9,'-1,1120,1115,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1164,9,'-1,1119,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1166 breaks that pattern by pairing 1119 with 1135, so the two values in a Mastertype 9
        ' list are not always 5 apart.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
       "values(1166,9,'-1,1119,1135,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1167 pairs 1121 with 1116 and follows the difference of 5 again.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
         "values(1167,9,'-1,1121,1116,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1168 to 1172 each hold one value between 1117 and 1121: 1169 has 1117, 1172 has 1121,
        ' 1168 has 1118, 1170 has 1119 and 1171 has 1120.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
      "values(1169,9,'-1,1117,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
           "values(1172,9,'-1,1121,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                  "values(1168,9,'-1,1118,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                  "values(1170,9,'-1,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                  "values(1171,9,'-1,1120,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 401 is the only Mastertype 5 row, and its list is 3, 4 and 5.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                   "values(401,5,'-1,3,4,5,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 201 is the only Mastertype 11 row. Its list is 1173 followed by the same 3, 4 and 5 as
        ' 401, and 201 is the value named in the MC1 of 1395 above.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                        "values(201,11,'-1,1173,3,4,5,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The Mastertype 13 rows cover each code from 1183 to 1203 exactly once, 21 rows in all,
        ' inserted out of numeric order. Every one of them carries the identical list
        ' -1,4,1110,1118,1117,1119,-10. Each statement is its own literal, so changing that list
        ' means editing all 21 statements.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                        "values(1187,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                           "values(1188,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                          "values(1190,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                              "values(1189,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                             "values(1193,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' Only the Mastercode differs between these statements. A mistyped or repeated code here
        ' would leave a gap or a duplicate in the 1183 to 1203 range, because nothing checks it.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                  "values(1196,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                               "values(1183,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                     "values(1184,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                   "values(1186,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                  "values(1185,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1192, 1191, 1195 and 1194 continue the mixed order. Their lists are the same as every
        ' other Mastertype 13 row.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                       "values(1192,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                              "values(1191,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                        "values(1195,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                   "values(1194,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1198, 1199 and 1201 appear before 1200 and 1197, which are inserted further down.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                        "values(1198,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                              "values(1199,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                     "values(1201,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                        "values(1202,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                 "values(1200,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                         "values(1197,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1203 is the last Mastertype 13 row and the highest code in that group.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                "values(1203,13,'-1,4,1110,1118,1117,1119,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The Mastertype 14 rows follow the same plan for codes 1204 to 1224: again 21 rows in
        ' mixed order, all with one shared list. The type 13 list is 4 followed by 1110, 1118,
        ' 1117 and 1119, while this one is 5 followed by 1111, 1113, 1112 and 1114. Both lists
        ' have seven entries.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                  "values(1204,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                         "values(1206,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                           "values(1207,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                          "values(1209,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                         "values(1212,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                       "values(1213,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' 1218 is inserted before 1217, and 1221 and 1222 come before 1216. This ordering affects
        ' only the sequence of calls, not the data stored.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                        "values(1218,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1217,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1221,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(1222,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
             "values(1216,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1205 is the lowest code after 1204 but is written well into the group, after 1216.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
           "values(1205,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1208,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1210,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
        "values(1211,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1214,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                              "values(1215,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1219 and 1220 fill in the codes skipped above, which leaves 1223 and 1224 to complete
        ' the range.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                                       "values(1219,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                      "values(1220,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                             "values(1223,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                            "values(1224,14,'-1,5,1111,1113,1112,1114,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The Mastertype 25 rows are 403 and 1225 to 1232, nine rows in all. Each has the
        ' three-entry list -1,3,-10, and 403 is the only one outside the 1225 to 1232 range.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
                          "values(403,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
            "values(1226,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
          "values(1227,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
           "values(1229,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
          "values(1230,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1225 and 1228 come after 1230, so the order of these statements again does not follow
        ' the codes.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
          "values(1225,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
         "values(1228,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        ' 1231 and 1232 complete the 1225 to 1232 range, with each code inserted once.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
     "values(1231,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
    "values(1232,25,'-1,3,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)

        ' The last three rows have Mastertype 16 and codes 1155 to 1157. Each holds two values
        ' from 1149 to 1154: 1153 and 1149, then 1150 and 1151, then 1154 and 1150. 1150 therefore
        ' appears in two of the lists.
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
     "values(1155,16,'-1,1153,1149,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
 "values(1156,16,'-1,1150,1151,-10',0,'','-1,-10',0,'')"
        ExecuteOnConnection(Sql, 1)
        Sql = "INSERT INTO MasterHelp ([Mastercode],[Mastertype],[MC1],[BlockMaster],[BlockNotes],[BlockVchType],[DeactivateMaster],[DeactivateNotes]) " & _
"values(1157,16,'-1,1154,1150,-10',0,'','-1,-10',0,'')"
        ' Once this call returns, every statement in the method has been sent. The method is a Sub
        ' and returns nothing, so a caller can only confirm the rows by what ExecuteOnConnection
        ' reports or by querying MasterHelp afterwards.
        ExecuteOnConnection(Sql, 1)

    End Sub
End Class
