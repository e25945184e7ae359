' Provides helpers for the voucher import form: reference-code and bill-by-bill lookups, a status
' log writer, date and code conversions, and handlers for quitting and for the selection check
' boxes. Each lookup opens an ADODB recordset on DollarConn with SQL built from its arguments,
' reads one field, and returns the type's default value on any error. SaveLog writes to
' DollarTBSummary through MyAtConn and shows the same entry in ListBox1. The select-all box drives
' three group boxes, and each group box drives its own item boxes.
Imports ADODB
Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form


    Private Function getOrderChallanRefCode(ByVal P_ItemCode, ByVal P_refNo, ByVal P_RecType, ByVal P_AdjRecType) As Long
        ' With errors ignored, a missing row, a failed query or a non-numeric RefCode leaves the
        ' result at 0, and execution still reaches Close.
        On Error Resume Next
        Dim rst As Recordset
        rst = New Recordset
        ' Single quotes in the reference number are doubled so they stay inside the SQL string
        ' literal, and the stored RefNo is left-trimmed before comparison. The numeric arguments
        ' go into the SQL unquoted.
        rst.Open("Select RefCode From VchItemRef Where Ltrim(RefNo)='" & Replace(P_refNo & "", "'", "''") & "' and ItemCode=" & P_ItemCode & " and RecType=" & P_RecType & " and AdjRecType=" & P_AdjRecType, DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        getOrderChallanRefCode = CLng(rst.Fields("RefCode").Value.ToString)
        rst.Close()
    End Function


    Private Function getRefCode(ByVal P_MasterCode, ByVal P_refNo) As Long
        On Error Resume Next
        Dim rst As Recordset
        rst = New Recordset
        ' Matches on the left-trimmed RefNo and the master code. A missing row makes the function
        ' return 0.
        rst.Open("Select RefCode From MasterOpening Where    Ltrim(RefNo)='" & Replace(P_refNo & "", "'", "''") & "' and MasterCode=" & P_MasterCode & "", DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        getRefCode = CLng(rst.Fields("RefCode").Value.ToString)
        rst.Close()
    End Function


    Private Function IsBillByBillEnable(ByVal P_MasterCode) As Boolean
        On Error Resume Next
        Dim rst As Recordset
        rst = New Recordset
        rst.Open("Select B1 From Master1 Where Code=" & P_MasterCode & "", DollarConn, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)

        ' Returns False if the master row is missing or B1 cannot be converted to a Boolean.
        IsBillByBillEnable = CBool(rst.Fields("B1").Value.ToString)
        rst.Close()
    End Function


    Private Sub SaveLog(ByVal VchType, ByVal StrDate, ByVal VoucherNo, ByVal Status)

        On Error Resume Next

        ' LSet pads each value to 20 characters, or cuts it to 20, so the list box lines form
        ' aligned columns. The database insert uses the unpadded values.
        Dim P_Type As String = LSet(Trim(VchType), 20)
        Dim P_strDate As String = LSet(Trim(StrDate), 20)
        Dim P_VoucherNo As String = LSet(Trim(VoucherNo), 20)

        ' RecType 2 and the form's FormID tag the row. The voucher number and status have their
        ' quotes doubled before insertion.
        MyAtConn.Execute("Insert Into DollarTBSummary  (FormID,RecType,C1,C2,C3,CStatus) Values  ('" & FormID & "',2,'" & Replace(VchType & "", "'", "''") & "','" & Format(StrDate, "dd-MM-yyyy") & "','" & VoucherNo.ToString.Trim.Replace("'", "''") & "','" & Status.ToString.Replace("'", "''") & "')")
        Me.ListBox1.Items.Add(P_Type & " ! " & P_strDate & " ! " & P_VoucherNo & " ! " & Status)

    End Sub


    Private Sub CmdQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQuit.Click

        ' While ProgressBar1 is visible, the handler only sets M_Quit and does not close the form.
        If ProgressBar1.Visible Then
            M_Quit = True
        Else
            FrmAskYesNo.Caption = "Quit"
            FrmAskYesNo.MSG = "Do you want to quit ?"
            FrmAskYesNo.ShowDialog()
            ' FrmAskYesNo reports the answer through YesNoID. Only 1 disposes this form.
            If YesNoID = 1 Then
                Me.Dispose()
            End If
        End If

    End Sub


    Public Function SetRomanDate_2_NepaliDate(ByVal RomanDate As Date) As String

        Dim Rst As ADODB.Recordset
        Rst = New ADODB.Recordset

        Dim nepalidate As String

        SetRomanDate_2_NepaliDate = ""

        ' Returns an empty string when the system DateString is longer than 10 characters.
        If Len(Trim(DateString)) > 10 Then
            Exit Function
        End If

        If CompInfo.NepaliCompany Then
            ' For Nepali companies, the converted date comes from the Nepalidate table. If no row
            ' matches, the result falls back to the Roman date as yyyy-MM-dd text.
            Rst = C_EQ.RunNepaliSqlQueryReturn("SELECT * FROM Nepalidate where RomanDate = #" & Format(RomanDate, "dd-MMM-yyyy") & "#  ", 1)

            If Rst.RecordCount > 0 Then
                nepalidate = Rst.Fields("NepaliDate").Value
            Else
                nepalidate = Format(RomanDate, "yyyy-MM-dd")
            End If
        Else
            nepalidate = Format(RomanDate, "yyyy-MM-dd")
        End If


        SetRomanDate_2_NepaliDate = nepalidate

    End Function


    Public Function MasterDrCr2Code(ByVal DRCR As String) As Long
        ' Only the exact string "D" gives 1. Any other value, including an empty string, gives 2.
        If DRCR = "D" Then
            MasterDrCr2Code = 1
        Else
            MasterDrCr2Code = 2
        End If
    End Function


    Private Sub CmdSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSelectAll.CheckedChanged
        On Error Resume Next


        ' Changing a group box fires that group's own handler. The direct assignments below still
        ' matter, because no event fires when a group box already holds the new value, and its
        ' item boxes could be out of step.
        Me.CmdSelectInv.Checked = Me.CmdSelectAll.Checked
        Me.CmdSelectAcc.Checked = Me.CmdSelectAll.Checked

        Me.CmdSelectFeature.Checked = Me.CmdSelectAll.Checked

        Me.CheckBoxInv1.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv2.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv3.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv4.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv5.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv6.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv7.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxInv8.Checked = Me.CmdSelectAll.Checked

        Me.CheckBoxAcc1.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxAcc2.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxAcc3.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxAcc4.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxAcc5.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxAcc6.Checked = Me.CmdSelectAll.Checked

        Me.CheckBoxOrd1.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxOrd2.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxOrd3.Checked = Me.CmdSelectAll.Checked
        Me.CheckBoxOrd4.Checked = Me.CmdSelectAll.Checked

    End Sub

    Private Sub lblStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblStatus.Click

    End Sub


    ''' <summary>
    ''' Reorders instrument numbers. For example, 7 gives 4 and 4 gives 7, while 1, 2 and 3 stay the
    ''' same. Any value outside 1 to 8 gives 0.
    ''' </summary>
    Private Function GetInstNo(ByVal P_InstStr As Integer) As Long
        GetInstNo = 0
        Select Case P_InstStr

            Case 1
                GetInstNo = 1
            Case 2
                GetInstNo = 2

            Case 3
                GetInstNo = 3

            Case 7
                GetInstNo = 4

            Case 8
                GetInstNo = 5

            Case 5
                GetInstNo = 6

            Case 4
                GetInstNo = 7
            Case 6
                GetInstNo = 8
            Case Else
                GetInstNo = 0

        End Select

    End Function

    Private Sub CmdSelectInv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSelectInv.CheckedChanged
        On Error Resume Next

        ' Copies the group box's state to all eight inventory item boxes.
        Me.CheckBoxInv1.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv2.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv3.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv4.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv5.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv6.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv7.Checked = Me.CmdSelectInv.Checked
        Me.CheckBoxInv8.Checked = Me.CmdSelectInv.Checked

    End Sub

    Private Sub CmdSelectAcc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSelectAcc.CheckedChanged
        On Error Resume Next

        ' Copies the group box's state to all six account item boxes.
        Me.CheckBoxAcc1.Checked = Me.CmdSelectAcc.Checked
        Me.CheckBoxAcc2.Checked = Me.CmdSelectAcc.Checked
        Me.CheckBoxAcc3.Checked = Me.CmdSelectAcc.Checked
        Me.CheckBoxAcc4.Checked = Me.CmdSelectAcc.Checked
        Me.CheckBoxAcc5.Checked = Me.CmdSelectAcc.Checked
        Me.CheckBoxAcc6.Checked = Me.CmdSelectAcc.Checked

    End Sub

    Private Sub CmdSelectFeature_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSelectFeature.CheckedChanged
        On Error Resume Next

        ' Copies the feature group box's state to the four CheckBoxOrd boxes.
        Me.CheckBoxOrd1.Checked = Me.CmdSelectFeature.Checked
        Me.CheckBoxOrd2.Checked = Me.CmdSelectFeature.Checked
        Me.CheckBoxOrd3.Checked = Me.CmdSelectFeature.Checked
        Me.CheckBoxOrd4.Checked = Me.CmdSelectFeature.Checked

    End Sub

End Class
