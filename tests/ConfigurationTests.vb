' xUnit builds a new ConfigurationTests for every test, so the constructor creates a fresh company
' in a new folder each time and leaves DatabaseHandles on it. Each test inserts the rows it needs
' into the company or year file, then calls ConfigurationInfo's loaders and asserts the decoded
' settings. This ties particular columns and rows to particular settings fields. Rows and Year are
' thin wrappers over Connection2, the year file's connection.
Imports GALRAZO

''' <summary>
''' ConfigurationInfo: the settings of a company made by CreateCompDB.ACCDatabase under a fresh data
''' folder, with the rows CreateCompDB seeds (Configuration2, SeriesSideWays, MasterAddFldDesc). The
''' company record, the parameter captions and the voucher series go in as plain INSERTs: nothing in
''' the program writes those rows.
''' </summary>
Public Class ConfigurationTests
    ''' <summary>
    ''' A single instance serves every load in a test. The update-then-reload step below shows that
    ''' each load reads the rows as they are at that moment.
    ''' </summary>
    Private ReadOnly Config As New ConfigurationInfo

    Public Sub New()
        CompanyFixture.SetDataDir(CompanyFile.NewFolder())
        Dim Creator As New CreateCompDB
        Assert.True(Creator.ACCDatabase("2024"))
        ' The seeding CreateCompDB has for these tables, where the new company lacks it.
        If Rows("Configuration2") = 0 Then Creator.InsertDefaultMaster_Configuration2()
        If Rows("SeriesSideWays") = 0 Then Creator.InsertDefaultMaster_SeriesSideWays()
        If Rows("MasterAddFldDesc") = 0 Then Creator.InsertDefaultMasterAddFldDesc()
    End Sub

    Private Function Rows(ByVal Table As String) As Integer
        ' The recordset's first field holds the count. Returning it as Integer relies on an
        ' implicit conversion from Object.
        Return DatabaseHandles.Connection2.Execute("SELECT COUNT(*) FROM " & Table).Fields(0).Value
    End Function

    Private Sub Year(ByVal Sql As String)
        DatabaseHandles.Connection2.Execute(Sql)
    End Sub

    <Fact>
    Public Sub EachSettingsGroupComesFromTheCompanysRows()
        ' -1 is Jet's True and 0 its False, so GST and additional cess are on and cess is off for
        ' the GST assertions below.
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, CurrSymbol, EnableGST, EnableCess, EnableACess) VALUES ('Asha Traders', 'Rs.', -1, 0, -1)")
        ' This parameter row, with two captions, loads as NumberofParameter 1, SrNo 2 and
        ' ParaCaption2 "Size". The assertions follow the loader's own decoding of the P columns.
        Year("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (-1, 2, 'Colour', 'Size')")

        ' Values not inserted above come from the seeded Configuration2 rows, so changing that
        ' seeding changes these expectations.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = Config.LoadConfigInventory()
        Assert.Equal(3, Inv.StkValueMethod)
        Assert.Equal(2, Inv.QtyDecimal)
        Assert.Equal(2, Inv.ItemPriceDecimal)
        Assert.True(Inv.ShowInvBalTillVchDate)
        Assert.False(Inv.AltUnit)
        Assert.Equal(1, Inv.udtInvParameterDet.NumberofParameter)
        Assert.Equal(2, Inv.udtInvParameterDet.udtInvParameterSettingDet.SrNo)
        Assert.Equal("Size", Inv.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2)

        Dim Acc As ConfigurationInfo.udtAccountConfiguration = Config.LoadConfigAccount()
        Assert.Equal(1, Acc.udtAccountSalesManConfigDet.NumberOfSaleman)
        Assert.Equal(1387L, Acc.udtAccountSalesManConfigDet.SalesManCaption1)
        Assert.Equal("Voucher Level", Acc.udtAccountSalesManConfigDet.CommissionApp3)
        Assert.False(Acc.udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill)

        Dim Hw As ConfigurationInfo.udtHardwareConfig = Config.LoadConfigHardware()
        Assert.Equal(65, Hw.LinesPerPage_Normal)
        Assert.Equal(60, Hw.LinesPerPage_Landscape)

        Dim Gst As ConfigurationInfo.udtGSTInfoConfiguration = Config.LoadConfigGSTInfo()
        Assert.True(Gst.EnableGST)
        Assert.False(Gst.EnableCess)
        Assert.True(Gst.EnableAddCess)
        Assert.Equal("Rs.", Config.LoadConfigDefaultInfo().CurrencySymbol)

        ' A changed row is what the next load gives.
        Year("UPDATE Configuration2 SET V7 = 3, B57 = -1 WHERE MasterCode = 6 AND MasterType = 6")
        ' MasterCode and MasterType pick the Configuration2 row a setting is read from. Row 6/6
        ' feeds QtyDecimal (V7) and AltUnit (B57). Row 1/1 feeds the account's non-party
        ' bill-by-bill flag (B38).
        Year("UPDATE Configuration2 SET B38 = -1 WHERE MasterCode = 1 AND MasterType = 1")
        Inv = Config.LoadConfigInventory()
        Assert.Equal(3, Inv.QtyDecimal)
        Assert.True(Inv.AltUnit)
        Assert.True(Config.LoadConfigAccount().udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill)
        ' An item group with no row of its own has no parameters.
        Assert.Equal(0, Config.LoadConfigParameter(55).SrNo)
    End Sub

    <Fact>
    Public Sub ASeriesIsReadFromItsTablesAndTheYearsNumberingWins()
        ' Master1 holds the series-wide numbering for series 270: prefix "S/" in T2 and starting
        ' number 1 in V9. The SeriesVchNoConf row gives 2024 its own prefix and a start of 100,
        ' which win for that year.
        Year("INSERT INTO Master1 (Code, MasterType, Name, Alias, V1, V9, V14, T1, T2) VALUES (270, 21, 'Sales', 'S', 9, 1, 2, '/', 'S/')")
        Year("INSERT INTO SeriesVchNoConf (SeriesCode, Year1, V6, T2) VALUES (270, 2024, 100, 'S24/')")
        ' SeriesConfig supplies the settlement settings: V18 becomes AccountCash 5 and T12 becomes
        ' CaptionCheque. B85 and B86 at -1 turn on e-invoice and e-way bill.
        Year("INSERT INTO SeriesConfig (Code, V18, B35, B46, B85, B86, T1, T12) VALUES (270, 5, -1, -1, -1, -1, 'Cash', 'Cheque')")
        ' Both MasterOptional rows are counted into OptFld (2) and loaded into a zero-based array,
        ' so SrNo 2 ends up at index 1.
        Year("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (270, 1, 'Vehicle No', 1)")
        Year("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (270, 2, 'Driver', 1)")

        Dim Vs As ConfigurationInfo.udtVoucherSeriesConfig = Config.LoadVoucherSeriesConfig(270, "OptionalWindow", 2024)
        Assert.Equal("Sales", Vs.Name)
        Assert.Equal("S24/", Vs.Prefix)
        Assert.Equal(100L, Vs.StartingNo)
        Assert.Equal(2L, Vs.OptFld)
        Assert.Equal("Driver", Vs.udtMasterOptionalFld(1).Caption)
        Assert.True(Vs.udtConfigEnaSettle.EnableCash)
        Assert.Equal(5L, Vs.udtConfigEnaSettle.AccountCash)
        Assert.Equal("Cheque", Vs.udtConfigEnaSettle.CaptionCheque)
        Assert.True(Vs.EnableEInvoice)
        Assert.True(Vs.EnableEWayBill)
        Assert.Equal("Last Bill No", Vs.udtSideWaysPrvBilldetails(0).Caption)
        Assert.Equal("Ageing", Vs.udtSideWaysGridPartydetails(1).FeildTagNameID)
        Assert.Equal("Line 4", Vs.udtMasterConfigDesFld.AFields(3).Caption)

        ' A year with no numbering row of its own keeps the series-wide one.
        Vs = Config.LoadVoucherSeriesConfig(270, "", 2023)
        Assert.Equal("S/", Vs.Prefix)
        Assert.Equal(1L, Vs.StartingNo)

        ' The OleDb form reads the same rows, on the year file as the program opens it, past an
        ' unused setting left NULL (which no writer here leaves) and the blank T98 and T99.
        Assert.True(AppGlobals.Company.ActiveDatase(DatabaseHandles.CompanyConnection.ConnectionString, DatabaseHandles.Connection2.ConnectionString, "Acc_Model"))
        Year("UPDATE Master1 SET V3 = NULL WHERE Code = 270")
        Vs = New NewMasterService().LoadVoucherSeriesConfig_ole(270, "OptionalWindow", 2023)
        ' Compares several fields at once as strings. Name, prefix and SeriesID 9 (from V1) come
        ' from Master1, and StartingNo 1 is the series-wide value, since 2023 has no row of its
        ' own.
        Assert.Equal({"Sales", "S/", "9", "1", "2", "Cheque", "Line 4"}, {Vs.Name, Vs.Prefix, CStr(Vs.SeriesID), CStr(Vs.StartingNo), CStr(Vs.OptFld), Vs.udtConfigEnaSettle.CaptionCheque, Vs.udtMasterConfigDesFld.AFields(3).Caption})
        Assert.Equal(100L, New NewMasterService().LoadVoucherSeriesConfig_ole(270, "", 2024).StartingNo)
    End Sub

    <Fact>
    Public Sub QuotationsAndNotesDropTheEInvoiceOrEWayBillTheirSeriesAsksFor()
        ' Each pair is a series code and the voucher type stored in Master1.V1. All three series
        ' ask for both e-invoice and e-way bill through B85 and B86.
        For Each Series As Integer() In {New Integer() {301, 26}, New Integer() {302, 17}, New Integer() {303, 11}}
            Year("INSERT INTO Master1 (Code, MasterType, Name, V1) VALUES (" & Series(0) & ", 21, 'Main', " & Series(1) & ")")
            Year("INSERT INTO SeriesConfig (Code, B85, B86) VALUES (" & Series(0) & ", -1, -1)")
        Next
        ' Type 26 keeps neither flag, type 17 keeps only e-invoice and type 11 keeps only e-way
        ' bill. The loader therefore clears the flags by voucher type after reading them.
        Dim Quotation As ConfigurationInfo.udtVoucherSeriesConfig = Config.LoadVoucherSeriesConfig(301)
        Assert.False(Quotation.EnableEInvoice)
        Assert.False(Quotation.EnableEWayBill)
        Dim DebitNote As ConfigurationInfo.udtVoucherSeriesConfig = Config.LoadVoucherSeriesConfig(302)
        Assert.True(DebitNote.EnableEInvoice)
        Assert.False(DebitNote.EnableEWayBill)
        Dim Issue As ConfigurationInfo.udtVoucherSeriesConfig = Config.LoadVoucherSeriesConfig(303)
        Assert.False(Issue.EnableEInvoice)
        Assert.True(Issue.EnableEWayBill)
    End Sub
End Class
