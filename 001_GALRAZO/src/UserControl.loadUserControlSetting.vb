' Builds a user's permission set from the UserControl table of the company file. udtTransaction
' holds one Boolean per transaction screen and action. udtUserControl gathers it with five other
' details structures into the value that loadUserControlSetting returns. That function reads the
' user's row through a parameterised ADODB command on DatabaseHandles.CompanyConnection. It walks
' the comma-separated names in C1 and sets each named flag to True by reflection, working through
' boxed copies because the structures are value types. It then fills four GeneralDetails fields
' from their own columns, so the field names here are a stored format that C1 must spell exactly.
Partial Public Class UserControl
    ''' <summary>
    ''' Each transaction screen has a flag named after it plus ten action flags: Add, Modify, List,
    ''' Delete, View, Cancel, Print, Email, SMS and Export. Every flag starts False in a new value
    ''' and becomes True only when C1 names it as TransactionDetails.&lt;field&gt;. Renaming a field
    ''' is therefore not local to the code: stored C1 entries with the old name stop matching and
    ''' are skipped without any error, so the right silently disappears.
    ''' </summary>
    Structure udtTransaction

        'Transaction Screens Permission
        Public TransactionPermission As Boolean

        'Sales Quotation
        Public Sale_Quotation As Boolean
        ''' <summary>
        ''' The screen flag Sale_Quotation and these action flags are independent fields. Granting
        ''' TransactionDetails.Sale_Quotation sets none of the actions, and granting an action does
        ''' not set the screen flag, so C1 must list each one that should be True.
        ''' </summary>
        Public Sale_Quotation_Add As Boolean
        Public Sale_Quotation_Modify As Boolean
        Public Sale_Quotation_List As Boolean
        Public Sale_Quotation_Delete As Boolean
        Public Sale_Quotation_View As Boolean
        Public Sale_Quotation_Cancel As Boolean
        Public Sale_Quotation_Print As Boolean
        Public Sale_Quotation_Email As Boolean
        Public Sale_Quotation_SMS As Boolean
        Public Sale_Quotation_Export As Boolean

        'Job Work Transfer Permission
        Public JobWorkTransfer As Boolean
        ''' <summary>
        ''' This group is spelt JobWorkTransfer with no underscores inside the name, unlike most
        ''' groups. The C1 entry must read TransactionDetails.JobWorkTransfer_Add exactly, because
        ''' the lookup compares names case-sensitively.
        ''' </summary>
        Public JobWorkTransfer_Add As Boolean
        Public JobWorkTransfer_Modify As Boolean
        Public JobWorkTransfer_List As Boolean
        Public JobWorkTransfer_Delete As Boolean
        Public JobWorkTransfer_View As Boolean
        Public JobWorkTransfer_Cancel As Boolean
        Public JobWorkTransfer_Print As Boolean
        Public JobWorkTransfer_Email As Boolean
        Public JobWorkTransfer_SMS As Boolean
        Public JobWorkTransfer_Export As Boolean

        'Purchase Quotation
        Public Purchase_Quotation As Boolean
        Public Purchase_Quotation_Add As Boolean
        Public Purchase_Quotation_Modify As Boolean
        Public Purchase_Quotation_List As Boolean
        Public Purchase_Quotation_Delete As Boolean
        Public Purchase_Quotation_View As Boolean
        Public Purchase_Quotation_Cancel As Boolean
        Public Purchase_Quotation_Print As Boolean
        Public Purchase_Quotation_Email As Boolean
        Public Purchase_Quotation_SMS As Boolean
        Public Purchase_Quotation_Export As Boolean

        'Purchase Order
        Public Purchase_Order As Boolean
        ''' <summary>
        ''' Purchase_Order and the Purchase group that follows share a prefix, but each is its own
        ''' field. For example, TransactionDetails.Purchase_Add grants nothing on
        ''' Purchase_Order_Add.
        ''' </summary>
        Public Purchase_Order_Add As Boolean
        Public Purchase_Order_Modify As Boolean
        Public Purchase_Order_List As Boolean
        Public Purchase_Order_Delete As Boolean
        Public Purchase_Order_View As Boolean
        Public Purchase_Order_Cancel As Boolean
        Public Purchase_Order_Print As Boolean
        Public Purchase_Order_Email As Boolean
        Public Purchase_Order_SMS As Boolean
        Public Purchase_Order_Export As Boolean

        'Purchase
        Public Purchase As Boolean
        Public Purchase_Add As Boolean
        Public Purchase_Modify As Boolean
        Public Purchase_List As Boolean
        Public Purchase_Delete As Boolean
        Public Purchase_View As Boolean
        Public Purchase_Cancel As Boolean
        Public Purchase_Print As Boolean
        Public Purchase_Email As Boolean
        Public Purchase_SMS As Boolean
        Public Purchase_Export As Boolean

        'Purchase Return
        Public Purchase_Return As Boolean
        Public Purchase_Return_Add As Boolean
        Public Purchase_Return_Modify As Boolean
        Public Purchase_Return_List As Boolean
        Public Purchase_Return_Delete As Boolean
        Public Purchase_Return_View As Boolean
        Public Purchase_Return_Cancel As Boolean
        Public Purchase_Return_Print As Boolean
        Public Purchase_Return_Email As Boolean
        Public Purchase_Return_SMS As Boolean
        Public Purchase_Return_Export As Boolean

        'Sale Order
        Public Sale_Order As Boolean
        Public Sale_Order_Add As Boolean
        Public Sale_Order_Modify As Boolean
        Public Sale_Order_List As Boolean
        Public Sale_Order_Delete As Boolean
        Public Sale_Order_View As Boolean
        Public Sale_Order_Cancel As Boolean
        Public Sale_Order_Print As Boolean
        Public Sale_Order_Email As Boolean
        Public Sale_Order_SMS As Boolean
        Public Sale_Order_Export As Boolean

        'Sale
        Public Sales As Boolean
        ''' <summary>
        ''' The sale screen's group is Sales, plural, while Sale_Order and Sale_Return use the
        ''' singular. For example, an entry TransactionDetails.Sale_Add matches no field and is
        ''' skipped.
        ''' </summary>
        Public Sales_Add As Boolean
        Public Sales_Modify As Boolean
        Public Sales_List As Boolean
        Public Sales_Delete As Boolean
        Public Sales_View As Boolean
        Public Sales_Cancel As Boolean
        Public Sales_Print As Boolean
        Public Sales_Email As Boolean
        Public Sales_SMS As Boolean
        Public Sales_Export As Boolean

        'Packing List
        Public Packing_List As Boolean
        Public Packing_List_Add As Boolean
        Public Packing_List_Modify As Boolean
        Public Packing_List_List As Boolean
        Public Packing_List_Delete As Boolean
        Public Packing_List_View As Boolean
        Public Packing_List_Cancel As Boolean
        Public Packing_List_Print As Boolean
        Public Packing_List_Email As Boolean
        Public Packing_List_SMS As Boolean
        Public Packing_List_Export As Boolean

        'Sales Return
        Public Sale_Return As Boolean
        Public Sale_Return_Add As Boolean
        Public Sale_Return_Modify As Boolean
        Public Sale_Return_List As Boolean
        Public Sale_Return_Delete As Boolean
        Public Sale_Return_View As Boolean
        Public Sale_Return_Cancel As Boolean
        Public Sale_Return_Print As Boolean
        Public Sale_Return_Email As Boolean
        Public Sale_Return_SMS As Boolean
        Public Sale_Return_Export As Boolean

        'Receipt
        Public Receipt As Boolean
        Public Receipt_Add As Boolean
        Public Receipt_Modify As Boolean
        Public Receipt_List As Boolean
        Public Receipt_Delete As Boolean
        Public Receipt_View As Boolean
        Public Receipt_Cancel As Boolean
        Public Receipt_Print As Boolean
        Public Receipt_Email As Boolean
        Public Receipt_SMS As Boolean
        Public Receipt_Export As Boolean

        'Payment
        Public Payment As Boolean
        Public Payment_Add As Boolean
        Public Payment_Modify As Boolean
        Public Payment_List As Boolean
        Public Payment_Delete As Boolean
        Public Payment_View As Boolean
        Public Payment_Cancel As Boolean
        Public Payment_Print As Boolean
        Public Payment_Email As Boolean
        Public Payment_SMS As Boolean
        Public Payment_Export As Boolean

        'Journal
        Public Journal As Boolean
        Public Journal_Add As Boolean
        Public Journal_Modify As Boolean
        Public Journal_List As Boolean
        Public Journal_Delete As Boolean
        Public Journal_View As Boolean
        Public Journal_Cancel As Boolean
        Public Journal_Print As Boolean
        Public Journal_Email As Boolean
        Public Journal_SMS As Boolean
        Public Journal_Export As Boolean

        'Contra
        Public Contra As Boolean
        Public Contra_Add As Boolean
        Public Contra_Modify As Boolean
        Public Contra_List As Boolean
        Public Contra_Delete As Boolean
        Public Contra_View As Boolean
        Public Contra_Cancel As Boolean
        Public Contra_Print As Boolean
        Public Contra_Email As Boolean
        Public Contra_SMS As Boolean
        Public Contra_Export As Boolean

        'Debit Note
        Public Debit_Note As Boolean
        Public Debit_Note_Add As Boolean
        Public Debit_Note_Modify As Boolean
        Public Debit_Note_List As Boolean
        Public Debit_Note_Delete As Boolean
        Public Debit_Note_View As Boolean
        Public Debit_Note_Cancel As Boolean
        Public Debit_Note_Print As Boolean
        Public Debit_Note_Email As Boolean
        Public Debit_Note_SMS As Boolean
        Public Debit_Note_Export As Boolean

        'Credit Note
        Public Credit_Note As Boolean
        Public Credit_Note_Add As Boolean
        Public Credit_Note_Modify As Boolean
        Public Credit_Note_List As Boolean
        Public Credit_Note_Delete As Boolean
        Public Credit_Note_View As Boolean
        Public Credit_Note_Cancel As Boolean
        Public Credit_Note_Print As Boolean
        Public Credit_Note_Email As Boolean
        Public Credit_Note_SMS As Boolean
        Public Credit_Note_Export As Boolean

        'Gate Pass In
        Public Gate_Pass_In As Boolean
        Public Gate_Pass_In_Add As Boolean
        Public Gate_Pass_In_Modify As Boolean
        Public Gate_Pass_In_List As Boolean
        Public Gate_Pass_In_Delete As Boolean
        Public Gate_Pass_In_View As Boolean
        Public Gate_Pass_In_Cancel As Boolean
        Public Gate_Pass_In_Print As Boolean
        Public Gate_Pass_In_Email As Boolean
        Public Gate_Pass_In_SMS As Boolean
        Public Gate_Pass_In_Export As Boolean

        'Material In
        Public Material_Receipt As Boolean
        ''' <summary>
        ''' The field name, Material_Receipt, is what C1 must use. The heading above reads Material
        ''' In, but that text plays no part in matching.
        ''' </summary>
        Public Material_Receipt_Add As Boolean
        Public Material_Receipt_Modify As Boolean
        Public Material_Receipt_List As Boolean
        Public Material_Receipt_Delete As Boolean
        Public Material_Receipt_View As Boolean
        Public Material_Receipt_Cancel As Boolean
        Public Material_Receipt_Print As Boolean
        Public Material_Receipt_Email As Boolean
        Public Material_Receipt_SMS As Boolean
        Public Material_Receipt_Export As Boolean

        'QC Material In
        Public QC_Material_In As Boolean
        Public QC_Material_In_Add As Boolean
        Public QC_Material_In_Modify As Boolean
        Public QC_Material_In_List As Boolean
        Public QC_Material_In_Delete As Boolean
        Public QC_Material_In_View As Boolean
        Public QC_Material_In_Cancel As Boolean
        Public QC_Material_In_Print As Boolean
        Public QC_Material_In_Email As Boolean
        Public QC_Material_In_SMS As Boolean
        Public QC_Material_In_Export As Boolean

        'QC Material Out
        Public QC_Material_Out As Boolean
        Public QC_Material_Out_Add As Boolean
        Public QC_Material_Out_Modify As Boolean
        Public QC_Material_Out_List As Boolean
        Public QC_Material_Out_Delete As Boolean
        Public QC_Material_Out_View As Boolean
        Public QC_Material_Out_Cancel As Boolean
        Public QC_Material_Out_Print As Boolean
        Public QC_Material_Out_Email As Boolean
        Public QC_Material_Out_SMS As Boolean
        Public QC_Material_Out_Export As Boolean

        'Material Issue
        Public Material_Issue As Boolean
        Public Material_Issue_Add As Boolean
        Public Material_Issue_Modify As Boolean
        Public Material_Issue_List As Boolean
        Public Material_Issue_Delete As Boolean
        Public Material_Issue_View As Boolean
        Public Material_Issue_Cancel As Boolean
        Public Material_Issue_Print As Boolean
        Public Material_Issue_Email As Boolean
        Public Material_Issue_SMS As Boolean
        Public Material_Issue_Export As Boolean

        'Gate Pass Out
        Public Gate_Pass_Out As Boolean
        Public Gate_Pass_Out_Add As Boolean
        Public Gate_Pass_Out_Modify As Boolean
        Public Gate_Pass_Out_List As Boolean
        Public Gate_Pass_Out_Delete As Boolean
        Public Gate_Pass_Out_View As Boolean
        Public Gate_Pass_Out_Cancel As Boolean
        Public Gate_Pass_Out_Print As Boolean
        Public Gate_Pass_Out_Email As Boolean
        Public Gate_Pass_Out_SMS As Boolean
        Public Gate_Pass_Out_Export As Boolean

        'Indent
        Public Indent As Boolean
        Public Indent_Add As Boolean
        Public Indent_Modify As Boolean
        Public Indent_List As Boolean
        Public Indent_Delete As Boolean
        Public Indent_View As Boolean
        Public Indent_Cancel As Boolean
        Public Indent_Print As Boolean
        Public Indent_Email As Boolean
        Public Indent_SMS As Boolean
        Public Indent_Export As Boolean

        'Stock Transfer
        Public Stock_Transfer As Boolean
        Public Stock_Transfer_Add As Boolean
        Public Stock_Transfer_Modify As Boolean
        Public Stock_Transfer_List As Boolean
        Public Stock_Transfer_Delete As Boolean
        Public Stock_Transfer_View As Boolean
        Public Stock_Transfer_Cancel As Boolean
        Public Stock_Transfer_Print As Boolean
        Public Stock_Transfer_Email As Boolean
        Public Stock_Transfer_SMS As Boolean
        Public Stock_Transfer_Export As Boolean

        'Physical Stock Verification
        Public PStk_Verification As Boolean
        ''' <summary>
        ''' The Physical Stock Verification screen is matched as PStk_Verification, so C1 entries
        ''' take the form TransactionDetails.PStk_Verification_Print and so on.
        ''' </summary>
        Public PStk_Verification_Add As Boolean
        Public PStk_Verification_Modify As Boolean
        Public PStk_Verification_List As Boolean
        Public PStk_Verification_Delete As Boolean
        Public PStk_Verification_View As Boolean
        Public PStk_Verification_Cancel As Boolean
        Public PStk_Verification_Print As Boolean
        Public PStk_Verification_Email As Boolean
        Public PStk_Verification_SMS As Boolean
        Public PStk_Verification_Export As Boolean

        'Work Order
        Public Work_Order As Boolean
        Public Work_Order_Add As Boolean
        Public Work_Order_Modify As Boolean
        Public Work_Order_List As Boolean
        Public Work_Order_Delete As Boolean
        Public Work_Order_View As Boolean
        Public Work_Order_Cancel As Boolean
        Public Work_Order_Print As Boolean
        Public Work_Order_Email As Boolean
        Public Work_Order_SMS As Boolean
        Public Work_Order_Export As Boolean

        'Production
        Public Production As Boolean
        Public Production_Add As Boolean
        Public Production_Modify As Boolean
        Public Production_List As Boolean
        Public Production_Delete As Boolean
        Public Production_View As Boolean
        Public Production_Cancel As Boolean
        Public Production_Print As Boolean
        Public Production_Email As Boolean
        Public Production_SMS As Boolean
        Public Production_Export As Boolean

        'Stock Journal
        Public Stock_Journal As Boolean
        Public Stock_Journal_Add As Boolean
        Public Stock_Journal_Modify As Boolean
        Public Stock_Journal_List As Boolean
        Public Stock_Journal_Delete As Boolean
        Public Stock_Journal_View As Boolean
        Public Stock_Journal_Cancel As Boolean
        Public Stock_Journal_Print As Boolean
        Public Stock_Journal_Email As Boolean
        Public Stock_Journal_SMS As Boolean
        Public Stock_Journal_Export As Boolean

        'Unassemble
        Public Unassemble As Boolean
        Public Unassemble_Add As Boolean
        Public Unassemble_Modify As Boolean
        Public Unassemble_List As Boolean
        Public Unassemble_Delete As Boolean
        Public Unassemble_View As Boolean
        Public Unassemble_Cancel As Boolean
        Public Unassemble_Print As Boolean
        Public Unassemble_Email As Boolean
        Public Unassemble_SMS As Boolean
        Public Unassemble_Export As Boolean

        'Internal Challan Out
        Public Internal_Challan_Out As Boolean
        Public Internal_Challan_Out_Add As Boolean
        Public Internal_Challan_Out_Modify As Boolean
        Public Internal_Challan_Out_List As Boolean
        Public Internal_Challan_Out_Delete As Boolean
        Public Internal_Challan_Out_View As Boolean
        Public Internal_Challan_Out_Cancel As Boolean
        Public Internal_Challan_Out_Print As Boolean
        Public Internal_Challan_Out_Email As Boolean
        Public Internal_Challan_Out_SMS As Boolean
        Public Internal_Challan_Out_Export As Boolean

        'Internal Challan In
        Public Internal_Challan_In As Boolean
        Public Internal_Challan_In_Add As Boolean
        Public Internal_Challan_In_Modify As Boolean
        Public Internal_Challan_In_List As Boolean
        Public Internal_Challan_In_Delete As Boolean
        Public Internal_Challan_In_View As Boolean
        Public Internal_Challan_In_Cancel As Boolean
        Public Internal_Challan_In_Print As Boolean
        Public Internal_Challan_In_Email As Boolean
        Public Internal_Challan_In_SMS As Boolean
        Public Internal_Challan_In_Export As Boolean

        'Job Card Creation
        Public Job_Card_Creation As Boolean
        Public Job_Card_Creation_Add As Boolean
        Public Job_Card_Creation_Modify As Boolean
        Public Job_Card_Creation_List As Boolean
        Public Job_Card_Creation_Delete As Boolean
        Public Job_Card_Creation_View As Boolean
        Public Job_Card_Creation_Cancel As Boolean
        Public Job_Card_Creation_Print As Boolean
        Public Job_Card_Creation_Email As Boolean
        Public Job_Card_Creation_SMS As Boolean
        Public Job_Card_Creation_Export As Boolean

        'Weigh Bridge
        Public Weigh_Bridge As Boolean
        Public Weigh_Bridge_Add As Boolean
        Public Weigh_Bridge_Modify As Boolean
        Public Weigh_Bridge_List As Boolean
        Public Weigh_Bridge_Delete As Boolean
        Public Weigh_Bridge_View As Boolean
        Public Weigh_Bridge_Cancel As Boolean
        Public Weigh_Bridge_Print As Boolean
        Public Weigh_Bridge_Email As Boolean
        Public Weigh_Bridge_SMS As Boolean
        Public Weigh_Bridge_Export As Boolean

        'Test Certificate
        Public Test_Certificate As Boolean
        Public Test_Certificate_Add As Boolean
        Public Test_Certificate_Modify As Boolean
        Public Test_Certificate_List As Boolean
        Public Test_Certificate_Delete As Boolean
        Public Test_Certificate_View As Boolean
        Public Test_Certificate_Cancel As Boolean
        Public Test_Certificate_Print As Boolean
        Public Test_Certificate_Email As Boolean
        Public Test_Certificate_SMS As Boolean
        Public Test_Certificate_Export As Boolean

        'Miscellaneous Data Entry
        Public MiscellaneousDataEntry As Boolean
        ''' <summary>
        ''' MiscellaneousDataEntry is a single flag with no actions of its own. OpeningInfo here and
        ''' Load_Sheet below each carry the full set of ten action flags.
        ''' </summary>
        Public OpeningInfo As Boolean
        Public OpeningInfo_Add As Boolean
        Public OpeningInfo_Modify As Boolean
        Public OpeningInfo_List As Boolean
        Public OpeningInfo_Delete As Boolean
        Public OpeningInfo_View As Boolean
        Public OpeningInfo_Cancel As Boolean
        Public OpeningInfo_Print As Boolean
        Public OpeningInfo_Email As Boolean
        Public OpeningInfo_SMS As Boolean
        Public OpeningInfo_Export As Boolean
        ''' <summary>
        ''' Load_Sheet's flags follow the same pattern, as
        ''' TransactionDetails.Load_Sheet_&lt;action&gt;.
        ''' </summary>
        Public Load_Sheet As Boolean
        Public Load_Sheet_Add As Boolean
        Public Load_Sheet_Modify As Boolean
        Public Load_Sheet_List As Boolean
        Public Load_Sheet_Delete As Boolean
        Public Load_Sheet_View As Boolean
        Public Load_Sheet_Cancel As Boolean
        Public Load_Sheet_Print As Boolean
        Public Load_Sheet_Email As Boolean
        Public Load_Sheet_SMS As Boolean
        Public Load_Sheet_Export As Boolean

    End Structure

    ''' <summary>
    ''' These six field names are the first part of every C1 entry and are looked up by name on this
    ''' type. They must remain public fields, because GetField with no binding flags only finds
    ''' public ones. A second-level field found through them is set only if it is a Boolean.
    ''' </summary>
    Structure udtUserControl
        Public MasterDetails As udtMaster
        Public TransactionDetails As udtTransaction
        Public ReportDetails As udtReport
        Public AdminDetails As udtAdmin
        Public GeneralDetails As udtGeneral
        Public BulkPrintDetails As udtBulkPrint
    End Structure

    ''' <summary>
    ''' Loads a user's rights from the UserControl table of the company file. C1 lists the rights
    ''' granted as Details.Field names (MasterDetails.Account, GeneralDetails.Backup, ...) separated
    ''' by commas; every right it does not name stays False. The SuperUser, VchSeriesGrp, MasterGrp
    ''' and MultiBranch columns give the GeneralDetails of the same names. An unknown user gets no
    ''' rights.
    ''' </summary>
    Public Function loadUserControlSetting(ByVal UserName As String) As udtUserControl
        ' The user name is bound as an adVarChar parameter of size 50 instead of being joined into
        ' the SQL text, so any quote in a name stays part of the value.
        Dim cmd As New ADODB.Command
        Dim rs As New ADODB.Recordset
        ' Rights is the function's own default return value boxed into an object, with every flag
        ' False and every GeneralDetails value zero. FieldInfo.SetValue on a structure needs a box
        ' to write into; passing the structure itself would change only a temporary copy.
        Dim Rights As ValueType = loadUserControlSetting
        Dim Details As Reflection.FieldInfo
        Dim Flag As Reflection.FieldInfo
        Dim DetailsValue As ValueType
        Dim Names() As String

        ' CompanyConnection returns DatabaseHandles.BackupConnection. That connection must already
        ' be open on the company file, or the query cannot run.
        cmd.ActiveConnection = DatabaseHandles.CompanyConnection
        cmd.CommandText = "SELECT * FROM UserControl WHERE Name = ?"
        cmd.Parameters.Append(cmd.CreateParameter("Name", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 50, UserName))
        rs.Open(cmd)
        ' Only the current row is read, so if several rows carry the same Name, the first one the
        ' recordset returns supplies the rights.
        If rs.RecordCount > 0 Then
            ' Appending "" turns a Null C1 into an empty string before Split. An empty C1 splits
            ' to one empty entry, which fails the two-part check below and grants nothing. For
            ' example, "MasterDetails.Account, TransactionDetails.Sales_Add" yields two entries,
            ' the second with a leading space.
            For Each Granted As String In Split(rs.Fields("C1").Value & "", ",")
                ' Trim removes the space after each comma, so " TransactionDetails.Sales_Add"
                ' still splits into "TransactionDetails" and "Sales_Add".
                Names = Split(Trim(Granted), ".")
                ' The entry must have exactly one dot, giving an upper bound of 1. A bare "Backup"
                ' gives 0 and "A.B.C" gives 2, and both are skipped.
                If UBound(Names) <> 1 Then Continue For
                ' The lookup is public and case-sensitive. A first part that is not one of
                ' udtUserControl's six fields, such as "transactiondetails", returns Nothing.
                Details = GetType(udtUserControl).GetField(Names(0))
                If Details Is Nothing Then Continue For
                ' The second part is looked up on the type of the details field, so
                ' "GeneralDetails.Backup" is searched in GeneralDetails' structure, not in
                ' udtTransaction.
                Flag = Details.FieldType.GetField(Names(1))
                ' Skips any name that is missing or not a Boolean, such as a numeric field. This
                ' leaves a non-Boolean field to the column assignments below.
                If Flag Is Nothing OrElse Flag.FieldType IsNot GetType(Boolean) Then Continue For
                ' GetValue on the boxed Rights returns a new box holding a copy of the nested
                ' structure, not a reference into Rights.
                DetailsValue = Details.GetValue(Rights)
                ' This sets the flag inside that boxed copy only. Rights itself is unchanged until
                ' the next line.
                Flag.SetValue(DetailsValue, True)
                ' Writes the changed copy back into Rights; without this step every granted flag
                ' would be lost. A name that appears twice just sets True again, with no further
                ' effect.
                Details.SetValue(Rights, DetailsValue)
            Next
            ' Unboxes the collected flags into the return value. This must come before the With
            ' block, or this assignment would overwrite the four GeneralDetails values set there.
            loadUserControlSetting = Rights
            ' These fields come from their own columns and are assigned after the C1 pass. For
            ' example, if C1 grants GeneralDetails.SuperUser but the SuperUser column is false,
            ' the result is False. None of the four columns may be Null, because CBool and CLng
            ' throw on DBNull.
            With loadUserControlSetting.GeneralDetails
                .SuperUser = CBool(rs.Fields("SuperUser").Value)
                .TagSeriesGroup = CLng(rs.Fields("VchSeriesGrp").Value)
                .TagMasterGroup = CLng(rs.Fields("MasterGrp").Value)
                .TagMultiBranch = CLng(rs.Fields("MultiBranch").Value)
            End With
        End If
        ' Closes the recordset whether or not a row was found. The returned structure holds copies
        ' of the values, so it keeps no link to the recordset.
        rs.Close()
    End Function

End Class
