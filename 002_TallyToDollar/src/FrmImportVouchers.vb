' Collects a date range and check-box options for an import, and shows the source XML file and the
' target company from shared values. Loading fills the header and default dates and wires shared
' key and focus handlers to both date boxes. Cancelling uses the shared flags M_Quit and
' M_DirectQuit: Escape only raises M_Quit while ProgressBar1 is visible, and QuitProcess turns
' that request into a confirmed stop. The remaining helpers normalise typed dates and amounts.
Imports System.Data.SqlClient
Imports GALRAZO

Partial Public Class FrmImportVouchers
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    ''' <summary>
    ''' Its Visible state is what the Escape handler reads as "work in progress".
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents CmdSave As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CmdQuit As System.Windows.Forms.Button
    Friend WithEvents TopPicture As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCompName As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents CheckBoxInv1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv5 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxAcc6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAcc1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtEndDate As System.Windows.Forms.TextBox
    Friend WithEvents txtStartDate As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CmdSelectInv As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv7 As System.Windows.Forms.CheckBox
    Friend WithEvents CmdSelectAcc As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInv8 As System.Windows.Forms.CheckBox
    Friend WithEvents lblVchDetails As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents CheckBoxInv2 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdSelectFeature As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxOrd4 As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox

    Private Sub FrmImportVouchers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            If ProgressBar1.Visible = True Then
                ' Only the request is flagged here; QuitProcess asks for confirmation later, so
                ' the form is not closed in the middle of work.
                M_Quit = True
            Else
                FrmAskYesNo.Caption = "Quit"
                FrmAskYesNo.MSG = "Do you want to quit ?"
                FrmAskYesNo.ShowDialog()
                If YesNoID = 1 Then
                    Me.Dispose()
                End If
            End If
        End If
        If e.KeyCode = Keys.A And e.Alt Then
            CmdSelectAll.Checked = True
            ' Setting Checked when it is already True raises no CheckedChanged event, so the
            ' handler is called directly to make sure it runs.
            CmdSelectAll_CheckedChanged(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no cancel was requested and True at once when a stop is already
    ''' confirmed. Otherwise it asks the user.
    ''' </summary>
    Private Function QuitProcess() As Boolean
        If M_Quit = False Then Return False
        If M_DirectQuit = True Then Return True
        FrmAskYesNo.Caption = "Quit"
        FrmAskYesNo.MSG = "Do you want to quit ?"
        FrmAskYesNo.ShowDialog()
        If YesNoID = 1 Then
            QuitProcess = True
            ' Remembering the confirmation makes every later call return True without asking
            ' again.
            M_DirectQuit = True
        Else
            ' Clearing the request lets work go on after a No answer, and a new Escape is needed
            ' before the user is asked again.
            M_Quit = False
            QuitProcess = False

        End If
    End Function

    Private Sub FrmImportVouchers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any failing step is skipped and the rest of the setup still runs.
        On Error Resume Next
        TopPicture.Width = Me.Width
        lblCompName.Width = Me.Width
        lblCompName.Text = "Source Tally XML  :  " & TallyXMlFile & " ,  Target Dollar Company  : " & DollarCompanyCode & " (" & DollarCompanyName & ") "
        ' The default range runs from the company start date to today, both written as dd-MM-yyyy
        ' with dashes.
        txtStartDate.Text = Format(DollarCompanyStartDate, "dd-MM-yyyy")
        txtEndDate.Text = Format(Now(), "dd-MM-yyyy")
        AddHandler txtStartDate.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf txtKeyDown)
        AddHandler txtEndDate.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf txtKeyDown)

        AddHandler txtStartDate.GotFocus, New System.EventHandler(AddressOf txt_GotFocus)
        AddHandler txtEndDate.GotFocus, New System.EventHandler(AddressOf txt_GotFocus)

        txtStartDate.Focus()
        txtStartDate.SelectionLength = 0
    End Sub


    ''' <summary>
    ''' Completes a typed date against a default dd-mm-yyyy date and returns dd-MM-yyyy. For
    ''' example, with the default 01-04-2023, the input 15/7 gives 15-07-2023 and 3.2.24 gives
    ''' 03-02-2024.
    ''' </summary>
    Private Function getDefDate(ByVal P_DefDate As String, ByVal P_NewDate As String) As String
        On Error Resume Next
        Dim P_Dd As Integer, P_Mm As Integer, P_Yy As Integer, P_Dd1 As Integer, P_Mm1 As Integer, P_Yy1 As Integer
        getDefDate = ""
        Dim P_Ary, P_Ary1

        P_Ary = Split(P_DefDate, "-")
        P_Dd1 = P_Ary(0)
        P_Mm1 = P_Ary(1)
        P_Yy1 = P_Ary(2)

        ' Dots, slashes and backslashes are accepted as separators by turning them into dashes
        ' before the split.
        P_NewDate = Replace(P_NewDate, ".", "-")
        P_NewDate = Replace(P_NewDate, "/", "-")
        P_NewDate = Replace(P_NewDate, "\", "-")
        P_Ary1 = Split(P_NewDate, "-")

        ' If the input has fewer than three parts, or a part is not numeric, the failing line is
        ' skipped. That part stays 0 and is then taken from the default below.
        P_Dd = P_Ary1(0)
        P_Mm = P_Ary1(1)
        P_Yy = P_Ary1(2)


        If P_Dd = 0 Then P_Dd = P_Dd1
        If P_Mm = 0 Then P_Mm = P_Mm1
        If P_Yy = 0 Then P_Yy = P_Yy1


        ' Two-digit years are read as 20xx, so 24 becomes 2024.
        If P_Yy < 2000 Then P_Yy = 2000 + P_Yy
        If P_Dd > 31 Then P_Dd = 30
        If P_Mm > 12 Then P_Mm = 12
        ' After the addition, only a negative year can still be below 2000, and it is replaced
        ' with the current year.
        If P_Yy < 2000 Then P_Yy = Year(Now())

        getDefDate = Format(P_Dd, "00") & "-" & Format(P_Mm, "00") & "-" & Format(P_Yy, "0000")

    End Function

    ''' <summary>
    ''' Returns the absolute value, so -125.5 gives 125.5 and 40 stays 40. The untyped parameter
    ''' accepts any value that converts to Double.
    ''' </summary>
    Private Function GetDoubleValue(ByVal P_Fval) As Double
        On Error Resume Next
        If P_Fval < 0 Then
            P_Fval = P_Fval * -1
        End If
        Return P_Fval
    End Function


    ''' <summary>
    ''' Turns a dd-mm-yyyy date into dd-Mon-yyyy with a three-letter month, so 5-3-2024 becomes
    ''' 05-Mar-2024. Only dashes are split on.
    ''' </summary>
    Private Function GetDate(ByVal P_Date As String) As String
        On Error Resume Next
        Dim P_Dd As Integer, P_Mm As Integer, P_Yy As Integer
        GetDate = ""
        Dim P_Ary
        P_Ary = Split(P_Date, "-")
        P_Dd = P_Ary(0)
        P_Mm = P_Ary(1)
        P_Yy = P_Ary(2)
        ' MonthName follows the current culture. If the month is outside 1 to 12, the call fails,
        ' the line is skipped and the empty string set above is returned.
        GetDate = Format(P_Dd, "00") & "-" & Strings.Left(MonthName(P_Mm), 3) & "-" & Format(P_Yy, "0000")

    End Function


End Class
