' Builds a formatted voucher number for one voucher from its series' numbering settings for a
' financial year, then writes that number into every table that stores it for the voucher. A first
' settings read of V4 and V1 decides whether to number at all. If numbering goes ahead, V4 and
' DatabaseHandles.ActiveModel select one of six queries over tran1 that return the starting number
' together with the prefix, suffix, separator, padding and embed settings. The starting number and
' the voucher's position are then combined, padded, decorated with a date, month or year label,
' and stamped by VchCode across the related tables on DatabaseHandles.Connection2. As a side
' effect, the year label is left in the shared DatabaseHandles.TextValue8.
Partial Public Class MasterService
    ''' <summary>
    ''' Vchdate is read by character position as dd-MM-yyyy text, so 05-04-2018 is 5 April 2018.
    ''' CurrentFinY supplies both the Year1 settings key and the year label. BooksFromDate starts
    ''' the one-year window. tmpAutoVchNo is the voucher's position in its series and is also stored
    ''' as AutoVchNo.
    ''' </summary>
    Public Function ReVchNumbering(Master_Code As Long, VchCode As Long, _
                                   Optional ByRef tmpAutoVchNo As Long = 1, _
                                   Optional ByRef Vchdate As String = "01-04-2018", _
                                   Optional ByRef BooksFromDate As Date = Nothing, _
                                   Optional ByRef CurrentFinY As Date = Nothing _
                                   ) As udtVchSetting
        ' VchNo starts empty so that the early exits return a blank number rather than Nothing.
        Dim ResVch As New udtVchSetting : ResVch.VchNo = ""
        ' Year label for the year-embedded layouts: the last two digits of CurrentFinY's year, a
        ' dash, then those digits plus one, so a year of 2018 gives 18-19.
        DatabaseHandles.TextValue8 = Mid(CStr(Year(CurrentFinY)), 3, 2) & "-" & CStr(CDbl(Mid(CStr(Year(CurrentFinY)), 3, 2)) + 1)
        ' Last day of the one-year window that starts at BooksFromDate: 01-04-2018 plus one year
        ' minus one day is 31-03-2019.
        Dim ToDate = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))
        Dim VchType As Integer
        ' Four-digit year of CurrentFinY, e.g. 2018, used as the Year1 key in every settings
        ' lookup below.
        VchType = Format(CurrentFinY, "yyyy")
        Dim strSQLSetting As String = ""
        Dim tmpNewVchNo As String = ""

        Dim rs As ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the check after
        ' the second query relies on.
        rs = New ADODB.Recordset : rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        ' Only V4 and V1 are needed to choose the path here; the remaining settings are fetched
        ' again inside the second query.
        rs.Open("select top 1 V4,V1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & " ", DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)

        ' A positive V1 bypasses numbering entirely, so nothing is written and an empty VchNo is
        ' returned.
        If rs.Fields("V1").Value > 0 Then GoTo SkipSetting
        ' With V4 = 0, the candidate vouchers are those of this series dated exactly on Vchdate,
        ' as converted by getLongDate.
        If rs.Fields("V4").Value = 0 Then
            ' In Acc_Model StartingNo is V6 as stored. Every column is an uncorrelated subquery
            ' repeated on each matching tran1 row, so the result has one row per voucher on that
            ' date and no row when there is none.
            If DatabaseHandles.ActiveModel = "Acc_Model" Then
                strSQLSetting = "select (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")   as StartingNo "
                strSQLSetting = strSQLSetting & " ,(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor "
                strSQLSetting = strSQLSetting & " ,(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & ",(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Suffix"
                strSQLSetting = strSQLSetting & " ,(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & " ,(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & " ,(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & " ,(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " from tran1 where seriescode = " & Master_Code & " "
                strSQLSetting = strSQLSetting & " and dated = " & getLongDate(Vchdate) & " "
            Else
                ' Outside Acc_Model, StartingNo is V6 when no voucher of this series exists on
                ' that date, and otherwise the highest AutoVchNo plus V6, so a maximum of 7 with
                ' V6 of 1 gives 8. Because this is an aggregate without GROUP BY, it returns a row
                ' even when nothing matches.
                strSQLSetting = "   SELECT  CASE WHEN count([autovchno])= 0 THEN (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")  else  max(autovchno) +(select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")"
                strSQLSetting = strSQLSetting & "   END as StartingNo "
                strSQLSetting = strSQLSetting & ",(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor"
                strSQLSetting = strSQLSetting & ",(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & ",(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & " ) as Suffix"
                strSQLSetting = strSQLSetting & ",(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & ",(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & ",(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & ",(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " FROM tran1 where seriescode = " & Master_Code & ""
                strSQLSetting = strSQLSetting & " and dated = " & getLongDate(Vchdate) & " "
            End If

        ElseIf rs.Fields("V4").Value = 1 Then 'MonthWise
            ' Month-wise filter: same month as Vchdate, via getMonthDate, and dated within
            ' BooksFromDate to ToDate, so a month number picks a single month inside the books
            ' year.
            If DatabaseHandles.ActiveModel = "Acc_Model" Then
                strSQLSetting = "select  (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")   as StartingNo "
                strSQLSetting = strSQLSetting & " ,(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor "
                strSQLSetting = strSQLSetting & " ,(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & " ,(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Suffix"
                strSQLSetting = strSQLSetting & " ,(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & " ,(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & " ,(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & " ,(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " from tran1 where seriescode = " & Master_Code & " "
                strSQLSetting = strSQLSetting & "  and month(dated) =  " & getMonthDate(Vchdate) & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(ToDate, 0, False) & " "
            Else
                ' Here StartingNo is V6 in both models; no maximum over existing AutoVchNo is
                ' taken, so the position alone sets the number.
                strSQLSetting = "   SELECT  (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")"
                strSQLSetting = strSQLSetting & " as StartingNo "
                strSQLSetting = strSQLSetting & ",(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor"
                strSQLSetting = strSQLSetting & ",(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & ",(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & " ) as Suffix"
                strSQLSetting = strSQLSetting & ",(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & ",(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & ",(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & ",(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " FROM tran1 where seriescode = " & Master_Code & ""
                strSQLSetting = strSQLSetting & "  and month(dated) = " & getMonthDate(Vchdate) & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(ToDate, 0, False) & " "
            End If
        ElseIf rs.Fields("V4").Value = 2 Then
            ' With V4 = 2 the filter is the whole BooksFromDate to ToDate window, so any voucher
            ' of the series in the books year yields a row.
            If DatabaseHandles.ActiveModel = "Acc_Model" Then
                strSQLSetting = "select (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")   as StartingNo "
                strSQLSetting = strSQLSetting & " ,(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor "
                strSQLSetting = strSQLSetting & " ,(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & ",(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Suffix"
                strSQLSetting = strSQLSetting & " ,(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & " ,(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & " ,(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & " ,(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " from tran1 where seriescode = " & Master_Code & ""
                strSQLSetting = strSQLSetting & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(ToDate, 0, False) & " "
            Else
                strSQLSetting = "   SELECT  (select top 1 V6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ")"
                strSQLSetting = strSQLSetting & "    as StartingNo "
                strSQLSetting = strSQLSetting & ",(select top 1 t1 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Separtor"
                strSQLSetting = strSQLSetting & ",(select top 1 t2 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as Preffix"
                strSQLSetting = strSQLSetting & ",(select top 1 t3 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & " ) as Suffix"
                strSQLSetting = strSQLSetting & ",(select top 1 V4 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchYr"
                strSQLSetting = strSQLSetting & ",(select top 1 T6 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadChr"
                strSQLSetting = strSQLSetting & ",(select top 1 V10 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as VchPadLen "
                strSQLSetting = strSQLSetting & ",(select top 1 V5 from SeriesVchNoConf where SeriesCode = " & Master_Code & " and  Year1= " & VchType & ") as EmbYear "

                strSQLSetting = strSQLSetting & " FROM tran1 where seriescode = " & Master_Code & ""
                strSQLSetting = strSQLSetting & " and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(ToDate, 0, False) & " "
            End If
        End If
        ' The same Recordset object is reused, so the settings row must be closed before the
        ' second query opens.
        If rs.State = 1 Then rs.Close()
        rs.Open(strSQLSetting, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no row there is no number to build, and VchNo stays empty.
        If rs.RecordCount = 0 Then GoTo SkipSetting
        ' VchYr repeats V4. All three branches compute the same value, StartingNo plus the
        ' position minus one: StartingNo 100 with tmpAutoVchNo 1 gives 100, and position 5 gives
        ' 104. The sum is held as text so it can be padded.
        If rs.Fields("VchYr").Value = 0 Then
            tmpNewVchNo = rs.Fields("StartingNo").Value + tmpAutoVchNo - 1
        ElseIf rs.Fields("VchYr").Value = 1 Then
            tmpNewVchNo = rs.Fields("StartingNo").Value + tmpAutoVchNo - 1
        Else
            tmpNewVchNo = rs.Fields("StartingNo").Value + tmpAutoVchNo - 1
        End If
        ' Pads on the left only when VchPadLen exceeds the current length, using the first
        ' character of VchPadChr; with length 4 and pad character 0, 104 becomes 0104. Val lets an
        ' empty pad length count as zero, which means no padding.
        If Val(rs.Fields("VchPadLen").Value) > Len(tmpNewVchNo) Then tmpNewVchNo = tmpNewVchNo.PadLeft(rs.Fields("VchPadLen").Value, rs.Fields("VchPadChr").Value)
        If rs.RecordCount > 0 Then
            ' Default layout of prefix, number and suffix; it stays when embyear is neither 1 nor
            ' 2 in the checks below.
            ResVch.VchNo = rs.Fields("Preffix").Value & tmpNewVchNo & rs.Fields("Suffix").Value
            ' VchYr 0 embeds the voucher date as yyyyMMdd cut from the dd-MM-yyyy text. With
            ' embyear 2 the date follows the separator and replaces the suffix; with embyear 1 it
            ' leads and replaces the prefix. With prefix S, number 0104, separator / and date
            ' 05-04-2018, embyear 2 gives S0104/20180405.
            If rs.Fields("VchYr").Value = 0 And rs.Fields("embyear").Value = 2 Then
                ResVch.VchNo = rs.Fields("Preffix").Value & tmpNewVchNo & rs.Fields("Separtor").Value & Mid(Vchdate, 7, 4) & Mid(Vchdate, 4, 2) & Mid(Vchdate, 1, 2)
            ElseIf rs.Fields("VchYr").Value = 0 And rs.Fields("embyear").Value = 1 Then
                ResVch.VchNo = Mid(Vchdate, 7, 4) & Mid(Vchdate, 4, 2) & Mid(Vchdate, 1, 2) & _
                               rs.Fields("Separtor").Value & tmpNewVchNo & rs.Fields("Suffix").Value
            End If

            ' VchYr 1 embeds the upper-cased first three letters of the month name taken from
            ' characters 4 to 5 of Vchdate, so 04 gives APR under an English locale. The same
            ' before-or-after rule gives S0104/APR or APR/0104 followed by the suffix.
            If rs.Fields("VchYr").Value = 1 And rs.Fields("embyear").Value = 2 Then
                ResVch.VchNo = rs.Fields("Preffix").Value & tmpNewVchNo & rs.Fields("Separtor").Value & UCase(Mid(MonthName(Mid(Vchdate, 4, 2)), 1, 3))
            ElseIf rs.Fields("VchYr").Value = 1 And rs.Fields("embyear").Value = 1 Then
                ResVch.VchNo = UCase(Mid(MonthName(Mid(Vchdate, 4, 2)), 1, 3)) & rs.Fields("Separtor").Value & tmpNewVchNo & rs.Fields("Suffix").Value
            End If
            ' VchYr 2 embeds the year label built at the start, giving S0104/18-19, or 18-19/0104
            ' followed by the suffix.
            If rs.Fields("VchYr").Value = 2 And rs.Fields("embyear").Value = 2 Then
                ResVch.VchNo = rs.Fields("Preffix").Value & tmpNewVchNo & rs.Fields("Separtor").Value & DatabaseHandles.TextValue8
            ElseIf rs.Fields("VchYr").Value = 2 And rs.Fields("embyear").Value = 1 Then
                ResVch.VchNo = DatabaseHandles.TextValue8 & rs.Fields("Separtor").Value & tmpNewVchNo & rs.Fields("Suffix").Value
            End If
        End If
        ' Right-aligns the number in 20 characters with leading spaces, while longer numbers are
        ' kept whole. The stored value includes those spaces: a 9-character S0104/APR gains 11
        ' spaces.
        ResVch.VchNo = ResVch.VchNo.PadLeft(20)
        ' Apostrophes are doubled so that a prefix, suffix or separator containing one stays
        ' inside the SQL string literal below.
        Dim sqlVchNo As String = Replace(ResVch.VchNo, "'", "''")

        ' Tran1 receives both the new text and the position as AutoVchNo, and the non-Acc_Model
        ' date-wise query reads AutoVchNo back as max(autovchno) when numbering later vouchers of
        ' that date.
        DatabaseHandles.Connection2.Execute("  UPDATE [Tran1] SET VchNo = '" & sqlVchNo & "', AutoVchNo = " & tmpAutoVchNo & "  WHERE Vchcode =  " & VchCode)
        ' The remaining tables store only the display number, each matched by VchCode; a table
        ' with no row for this voucher is left unchanged.
        DatabaseHandles.Connection2.Execute("  UPDATE [Tran2] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [GSTSummary] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [BankRCOpn] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [BatchDetails] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [BundleUID] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [GSTSummaryOtherVch] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [ItemMRPWiseDetails] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [ItemParameterDetails] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [ItemSerialNumer] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [JobCard] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [LabourCharges] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [MasterBinItem] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [MasterBundle] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [VchJobDetails] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [VchItemRef] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [VchMatIssRecRef] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
        DatabaseHandles.Connection2.Execute("  UPDATE [VchTransport] SET VchNo = '" & sqlVchNo & "'  WHERE Vchcode =  " & VchCode)
' Reached directly when V1 is positive or the settings query finds no row, so nothing above
' is written.
SkipSetting:
        ' Both the skip path and the normal path end here, closing whichever query is still open.
        If rs.State = 1 Then rs.Close()

        ' VchNo is empty when numbering was skipped, and otherwise holds the padded text just
        ' written to the tables.
        Return ResVch
    End Function
End Class
