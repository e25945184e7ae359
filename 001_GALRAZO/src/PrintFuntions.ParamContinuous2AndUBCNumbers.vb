' Builds printable text fragments for one voucher item line, chosen by a voucher code and an item
' serial number, using markup tokens such as {TEXT,...} and {SET_LEFT,*} that the print layer
' reads. Param_Continuous_2 first reads display switches from Configuration2 and from the item's
' parent group. It then turns each itemparameterdetails row into one comma-separated print line.
' The two UBC functions list barcode values row by row, separated by <NewRow>. Every query goes
' through the shared DatabaseHandles.CacheRecordset, so each call replaces whatever that recordset
' held and leaves it open on its own last query.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Printing
Imports System.Management
Imports ADODB
Imports ADODB.ObjectStateEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Partial Public Class PrintFuntions

#Region "Param_Continuous_2"

    ''' <summary>
    ''' Returns one "{SET_LEFT,*}{TEXT,line,80,L}" entry per detail row whose built text is not
    ''' blank, each ending in vbNewLine. It returns an empty string when no row qualifies. The
    ''' columns shown depend on configuration flags that are read first. If a configuration query
    ''' returns no row, its flags keep their defaults of False or 0. For example, Parafltr 0 then
    ''' shows no parameters, and Batch 0 selects BCN.
    ''' </summary>
    Function Param_Continuous_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String

        Dim MainQty As Boolean, Parafltr As Integer, MRP As Boolean, Para1 As Boolean
        Dim Para2 As Boolean, Para5 As Boolean, AltQty As Boolean, SubQty As Boolean, J As String, Tmprcdset As New Recordset
        Dim Batch As Integer, TrackingID As Boolean, AltQtyFltr As Integer, TmpStr As String, TmpSql As String, RsltStr As String = ""

        Dim tmpstrarr() As String
        ' The first configuration row sets these values. V26 sets how many sale prices are printed
        ' and V25 how many parameters. b57 and b58 switch on AltQty and SubQty. v50 picks BCN when
        ' 0 and BatchNo when 1.
        J = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' ADO raises an error when Open is called on a recordset that is already open, so the
        ' recordset is closed first. The same guard comes before every query in this class.
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(J, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            AltQtyFltr = DatabaseHandles.CacheRecordset.Fields("V26").Value
            Parafltr = DatabaseHandles.CacheRecordset.Fields("V25").Value
            AltQty = DatabaseHandles.CacheRecordset.Fields("b57").Value
            SubQty = DatabaseHandles.CacheRecordset.Fields("b58").Value
            Batch = DatabaseHandles.CacheRecordset.Fields("v50").Value
        End If

        ' B72 switches on LotNo, B63 MRP, B62 the sale prices, and B61 the V4/V3 pair. b69 goes
        ' into MainQty, which only decides whether BCN or BatchNo can appear. The MainQty quantity
        ' column is printed whatever this flag is.
        J = "Select B61,B62,B63,b69,B72 FROM Configuration2 where masterCode = 6 and MasterType = 5"
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(J, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Para5 = DatabaseHandles.CacheRecordset.Fields("B72").Value
            MRP = DatabaseHandles.CacheRecordset.Fields("B63").Value
            Para1 = DatabaseHandles.CacheRecordset.Fields("B61").Value
            Para2 = DatabaseHandles.CacheRecordset.Fields("B62").Value
            MainQty = DatabaseHandles.CacheRecordset.Fields("b69").Value
        End If

        ' B9 switches on the TrackingID column.
        J = "Select B9 FROM Configuration2 where masterCode = 6 and MasterType = 3"
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(J, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            TrackingID = DatabaseHandles.CacheRecordset.Fields("B9").Value
        End If

        ' Finds the parent groups of the items on this line. pno is a NumberOfParameter taken with
        ' TOP 1 and no ORDER BY. The Long arguments are joined straight into the SQL text through
        ' implicit conversion. For example, vchcode 120 and itemsrno 3 give "...where vchcode=120
        ' and itemsrno=3))".
        tmpstrarr = {"select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=", TMPVCHCODE, " and itemsrno=", TMPSRNO, "))"}
        J = String.Concat(tmpstrarr)
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(J, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        ' Only the first group row is read, even when the line's items fall under several groups.
        ' MainQty is replaced by B7 whenever a group row exists, which overrides b69. Parafltr is
        ' replaced only when V11 is 1 and pno is not null.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If DatabaseHandles.CacheRecordset.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields("pno").Value) Then Parafltr = DatabaseHandles.CacheRecordset.Fields("pno").Value
            End If
            MainQty = DatabaseHandles.CacheRecordset.Fields("B7").Value
        End If

        ' Fields are later read by name, so the order of columns in this SELECT can change without
        ' affecting the output.
        TmpSql = "select BCN,LotNo,BatchNo,Para1,Para2,Para3,Para4,Para5,MRP,SalePrice1,SalePrice2,SalePrice3,MainQty,"
        tmpstrarr = {TmpSql, "AltQty,SubQty,V4,V3,TrackingID,vchtype from itemparameterdetails where vchcode=", TMPVCHCODE, " and itemsrno=", TMPSRNO, " "}
        TmpSql = String.Concat(tmpstrarr)
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)

        ' TmpStr holds the line for the current row. It is written into RsltStr at the start of
        ' the next pass and once more after the loop, so the last row's line is kept.
        TmpStr = ""
        RsltStr = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not (DatabaseHandles.CacheRecordset.EOF)
                ' Writes out the previous row's line. A row whose fields are all null or switched
                ' off leaves TmpStr blank, so no empty TEXT entry is printed for it.
                If VB.Len(Trim(TmpStr)) > 0 Then
                    RsltStr &= "{SET_LEFT,*}" & "{TEXT," & TmpStr & ",80,L}" + vbNewLine
                End If
                TmpStr = ""
                ' The identifier piece is BCN when Batch is 0 and BatchNo when Batch is 1. Any
                ' other Batch value, or MainQty False, prints neither. Each piece ends with " , "
                ' so the next piece can be added directly.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("BCN").Value)) And MainQty = True And Batch = 0 Then
                    TmpStr = String.Concat(TmpStr, "") & DatabaseHandles.CacheRecordset.Fields("BCN").Value & " , "
                End If

                ' LotNo and TrackingID each depend only on their own flag and a non-null value,
                ' and both keep the trailing separator.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("LotNo").Value)) And Para5 = True Then
                    TmpStr = TmpStr & DatabaseHandles.CacheRecordset.Fields("LotNo").Value & " , "
                End If

                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("BatchNo").Value)) And MainQty = True And Batch = 1 Then
                    TmpStr = TmpStr & DatabaseHandles.CacheRecordset.Fields("BatchNo").Value & " , "
                End If

                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("TrackingID").Value)) And TrackingID = True Then
                    TmpStr = TmpStr & DatabaseHandles.CacheRecordset.Fields("TrackingID").Value & " , "
                End If

                ' Parafltr picks how many of Para1 to Para5 are printed, from 1 to 5. Each code
                ' becomes a name through MasterParameterCode2Name, and the last one in range gets
                ' no separator. Values outside 1 to 5 print no parameters. The loop is walking
                ' CacheRecordset, so this helper must not reopen or move that recordset.
                If Parafltr = 1 Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value)
                    End If
                ElseIf Parafltr = 2 Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para2").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para2").Value)
                    End If
                ElseIf Parafltr = 3 Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para2").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para2").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para3").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para3").Value)
                    End If
                ElseIf Parafltr = 4 Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para2").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para2").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para3").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para3").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para4").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para4").Value)
                    End If
                ElseIf Parafltr = 5 Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para1").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para1").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para2").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para2").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para3").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para3").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para4").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para4").Value) & " , "
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("Para5").Value)) Then
                        TmpStr = TmpStr & MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields("Para5").Value)
                    End If
                End If

                ' Removes one trailing " , ", which is left when the last requested parameter is
                ' null or no parameter block ran. For example, BCN "A12", Parafltr 2, Para1 name
                ' "Red" and a null Para2 give "A12 , Red , ", which becomes "A12 , Red".
                If TmpStr.EndsWith(" , ") Then TmpStr = TmpStr.Substring(0, TmpStr.Length - 3)
                ' From here each value gets " , " in front of it, so null or zero values are
                ' skipped without leaving empty slots. A line with nothing before the first value
                ' therefore starts with the separator. Numbers pass through
                ' NumberToWords.FormatAmount with 2 as the second argument.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("MRP").Value)) And MRP = True Then
                    If DatabaseHandles.CacheRecordset.Fields("MRP").Value <> 0 Then
                        TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("MRP").Value, 2)
                    End If
                End If

                ' Runs only when Para2 is True. AltQtyFltr 1, 2 or 3 prints SalePrice1 up to that
                ' numbered price, skipping null or zero prices. Other values print no prices.
                If Para2 = True Then
                    If AltQtyFltr = 1 Then
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                    ElseIf AltQtyFltr = 2 Then
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                    ElseIf AltQtyFltr = 3 Then
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice1").Value, 2)
                            End If
                        End If
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice2").Value, 2)
                            End If
                        End If
                        If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SalePrice3").Value)) Then
                            If DatabaseHandles.CacheRecordset.Fields("SalePrice3").Value <> 0 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SalePrice3").Value, 2)
                            End If
                        End If
                    End If
                End If


                ' The MainQty column prints whenever it is non-null and nonzero, whatever the
                ' MainQty flag is. For vchtype 9, 11, 12 or 26 the sign is flipped before
                ' formatting, so a stored -5 is formatted as 5 and a stored 5 as -5. Other
                ' vchtypes keep the stored sign.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("MainQty").Value)) Then
                    If DatabaseHandles.CacheRecordset.Fields("MainQty").Value <> 0 Then
                        If (DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 12 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 26) Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 11 Then
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("MainQty").Value * -1, 2)
                        Else
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("MainQty").Value, 2)
                        End If
                    End If
                End If

                ' AltQty also needs the b57 flag and follows the same sign rule by vchtype.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("AltQty").Value)) And AltQty = True Then
                    If DatabaseHandles.CacheRecordset.Fields("AltQty").Value <> 0 Then
                        If (DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 12 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 26) Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 11 Then
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("AltQty").Value * -1, 2)
                        Else
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("AltQty").Value, 2)
                        End If
                    End If
                End If

                ' SubQty needs the b58 flag and follows the same sign rule by vchtype.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("SubQty").Value)) And SubQty = True Then
                    If DatabaseHandles.CacheRecordset.Fields("SubQty").Value <> 0 Then
                        If (DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 12 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 26) Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 11 Then
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SubQty").Value * -1, 2)
                        Else
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("SubQty").Value, 2)
                        End If
                    End If
                End If

                ' The Para1 flag controls the V4 and V3 columns, not the Para1 field. V4 prints
                ' with its stored sign for every vchtype. V3 has its sign flipped for vchtype 9,
                ' 11, 12 or 26, like the quantities.
                If Para1 = True Then
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("V4").Value)) Then
                        If DatabaseHandles.CacheRecordset.Fields("V4").Value <> 0 Then
                            TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("V4").Value, 2)
                        End If
                    End If
                    If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields("V3").Value)) Then
                        If DatabaseHandles.CacheRecordset.Fields("V3").Value <> 0 Then
                            If (DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 9 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 12 Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 26) Or DatabaseHandles.CacheRecordset.Fields("vchtype").Value = 11 Then
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("V3").Value * -1, 2)
                            Else
                                TmpStr = TmpStr & " , " & NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields("V3").Value, 2)
                            End If
                        End If
                    End If
                End If
                ' Moves to the next detail row. The line just built stays in TmpStr until the next
                ' pass or the final write after the loop.
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        ' Writes out the last row's line, which the flush at the top of the loop never reaches.
        If VB.Len(Trim(TmpStr)) > 0 Then
            RsltStr &= "{SET_LEFT,*}" & "{TEXT," & TmpStr & ",80,L}" + vbNewLine
        End If

        ' The result is empty when no detail rows exist or every built line was blank.
        Param_Continuous_2 = RsltStr

    End Function

#End Region

#Region "UBC_No_Continue_MRP"
    ''' <summary>
    ''' Lists BCN values from ItemMRPWiseDetails for the line, adding &lt;NewRow&gt; after each row.
    ''' A null BCN still adds &lt;NewRow&gt;, so the marker count equals the row count and positions
    ''' stay aligned. The list is wrapped as "{TEXT,values,CharSize,CharAlign}" using the class's
    ''' CharSize and CharAlign. For example, rows "B1", null and "B3" give
    ''' "{TEXT,B1&lt;NewRow&gt;&lt;NewRow&gt;B3&lt;NewRow&gt;,CharSize,CharAlign}".
    ''' </summary>
    Function UBC_No_Continue_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal MRPSrno As Long = 1) As String

        Dim TmpStr As String, TmpSql As String, tmpstrarr() As String

        ' Starts as an empty string, which is returned unchanged when the query finds no rows.
        UBC_No_Continue_MRP = ""
        tmpstrarr = {"select BCN from ItemMRPWiseDetails where vchcode=", TMPVCHCODE, " and itemsrno=", TMPSRNO, "   "}
        TmpSql = String.Concat(tmpstrarr)

        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)

        TmpStr = ""

        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not (DatabaseHandles.CacheRecordset.EOF)
                ' The two checks below cover both cases for each row, so every row adds exactly
                ' one <NewRow>.
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                    TmpStr = TmpStr & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TmpStr = TmpStr & "<NewRow>"
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If
        ' Rows that are all null still produce "<NewRow>" text, which is not blank, so they still
        ' yield a TEXT entry.
        If VB.Len(Trim(TmpStr)) > 0 Then
            UBC_No_Continue_MRP = "{TEXT," & TmpStr & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function
#End Region

#Region "UBC_No_Continue"
    ''' <summary>
    ''' Works like UBC_No_Continue_MRP but reads itemparameterdetails. Only Fields(0), which is BCN
    ''' in this query, is printed, one &lt;NewRow&gt; per row, with null rows still adding their
    ''' marker. The result is wrapped with the class's CharSize and CharAlign, or is empty when
    ''' there are no rows.
    ''' </summary>
    Function UBC_No_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String

        Dim TmpStr As String, TmpSql As String, tmpstrarr() As String

        UBC_No_Continue = ""
        tmpstrarr = {"select BCN,BatchNo from itemparameterdetails where vchcode=", TMPVCHCODE, " and itemsrno=", TMPSRNO, "   "}
        TmpSql = String.Concat(tmpstrarr)
        If DatabaseHandles.CacheRecordset.State = adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TmpSql, DatabaseHandles.CacheConnection, adOpenDynamic, adLockOptimistic)

        TmpStr = ""

        ' Fields(0) is read by position, so BCN must stay the first column in the SELECT above.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            Do While Not (DatabaseHandles.CacheRecordset.EOF)
                If Not (IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                    TmpStr = TmpStr & DatabaseHandles.CacheRecordset.Fields(0).Value & "<NewRow>"
                End If
                If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                    TmpStr = TmpStr & "<NewRow>"
                End If
                DatabaseHandles.CacheRecordset.MoveNext()
            Loop
        End If

        If VB.Len(Trim(TmpStr)) > 0 Then
            UBC_No_Continue = "{TEXT," & TmpStr & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function
#End Region

#Region "UBC_Image"
    ''' <summary>
    ''' Returns an empty string for any input, so concatenating its result adds nothing to the
    ''' printed output.
    ''' </summary>
    Function UBC_Image(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        UBC_Image = ""
    End Function
#End Region

End Class
