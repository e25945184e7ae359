' Copies a fixed list of tables from another Access file, opened through the Jet OLE DB provider
' with a database password, into the database behind DatabaseHandles.Connection2. Each table goes
' through the same three steps in a fixed order. First its source rows are read into a fresh
' DataTable, and the rows are kept in the Added state. Then the destination table is emptied with
' a DELETE run on Connection2. Last, those rows are written back through an OleDbDataAdapter whose
' INSERT comes from an OleDbCommandBuilder, on a new OleDbConnection built from Connection2's
' connection string. Connection2 is the only state shared between the steps, so the caller must
' have it open and pointing at the target company database.
Imports GALRAZO
Imports OleDbJet

Partial Public Class CreateCompDB

    ''' <summary>
    ''' Replaces the contents of each listed table in the current company database
    ''' (DatabaseHandles.Connection2) with the rows of the same table in the Access file at DBConn. Each
    ''' table is handled in turn with its own read, clear and insert, and no transaction spans them.
    ''' If any step throws, the tables before it already hold the copied rows and the tables after
    ''' it keep their old rows. DBConn is used as a file path, both in a Jet connection string and
    ''' inside a bracketed SQL database reference.
    ''' </summary>
    Sub CopyMasterFromAnotherDB(ByVal DBConn As String)
        ' The adapter and connection variables are reassigned in every block. The myData* pair
        ' serves each source read and the myConnection/adp pair serves each destination write, so
        ' no block depends on an object left over from an earlier one.
        Dim myDataAdapter As OleDbDataAdapter
        Dim myDataConnection As OleDbConnection
        ' myCommand holds the source SELECT during a read and the builder-generated INSERT during
        ' a write. It is reassigned before each use, so the two roles never hold at the same
        ' moment.
        Dim myCommand As OleDbCommand
        Dim myConnection As OleDbConnection
        Dim adp As OleDbDataAdapter
        ' Despite its name, myInsertCommand only ever holds a destination SELECT. The command
        ' builder reads the column and key schema from it and never runs it as an insert.
        Dim myInsertCommand As OleDbCommand
        ' There is one DataTable per copied table. Fill creates the columns from the result of the
        ' source query, so none of these tables needs a schema declared in advance.
        Dim masterdt As DataTable
        Dim miscdt As DataTable
        Dim itemgrdt As DataTable
        Dim seriesdt As DataTable
        Dim acbudtrgdt As DataTable
        Dim QtyGrpdt As DataTable
        Dim helpdt As DataTable
        Dim parconfdt As DataTable
        Dim defcnfpardt As DataTable
        Dim openingdt As DataTable
        Dim multicurrdt As DataTable
        Dim itemcridt As DataTable
        Dim distdt As DataTable
        Dim binitmdt As DataTable
        Dim masteropentmdt As DataTable
        Dim preopnitmdt As DataTable
        Dim srdt As DataTable
        Dim optdt As DataTable
        Dim itemparamdt As DataTable
        Dim stpuncdt As DataTable
        Dim taxchngdt As DataTable
        Dim shftdt As DataTable
        Dim mastershift As DataTable
        Dim costcentdt As DataTable
        Dim bankrcopndt As DataTable
        Dim mutipricedt As DataTable
        Dim mastslnumdt As DataTable
        Dim srsdt As DataTable
        Dim tdsconfig As DataTable
        Dim multialiasdt As DataTable
        Dim mascatdt As DataTable
        Dim compdt As DataTable


        ' Master1 is first cleared and refilled by a single Jet SQL statement that reads the
        ' external file directly through Connection2, with no DataTable involved.
        DatabaseHandles.Connection2.Execute("delete from Master1")
        ' Jet resolves the bracketed "[MS Access;PWD=...;DATABASE=path].table" prefix as a table
        ' in another Access file. Every "]" is stripped from the path so the bracket cannot be
        ' closed early; if the path really contains "]", the reference names a different file.
        DatabaseHandles.Connection2.Execute("insert into Master1 select * from  [MS Access;PWD=DB_PASSWORD;DATABASE=" & Replace(DBConn, "]", "") & "].master1 ")
        ' Every DataTable starts empty. Fill appends to existing rows, so filling a reused table
        ' would send the earlier rows to the destination a second time.
        masterdt = New DataTable
        miscdt = New DataTable
        itemgrdt = New DataTable
        seriesdt = New DataTable
        acbudtrgdt = New DataTable
        QtyGrpdt = New DataTable
        helpdt = New DataTable
        parconfdt = New DataTable
        defcnfpardt = New DataTable
        openingdt = New DataTable
        multicurrdt = New DataTable
        itemcridt = New DataTable
        distdt = New DataTable
        binitmdt = New DataTable
        masteropentmdt = New DataTable
        preopnitmdt = New DataTable
        srdt = New DataTable
        optdt = New DataTable
        itemparamdt = New DataTable
        stpuncdt = New DataTable
        taxchngdt = New DataTable
        shftdt = New DataTable
        mastershift = New DataTable
        costcentdt = New DataTable
        bankrcopndt = New DataTable
        mutipricedt = New DataTable
        mastslnumdt = New DataTable
        srsdt = New DataTable
        tdsconfig = New DataTable
        multialiasdt = New DataTable
        mascatdt = New DataTable
        compdt = New DataTable


        ' This is the Jet 4.0 provider with the Jet OLEDB:Database Password property. DBConn goes
        ' in as Data Source unchanged, unlike the "]"-stripped copy in the SQL above. If the file
        ' is missing or the password is wrong, the failure surfaces at Fill, not here.
        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")

        Try
            ' Select * takes whatever columns the source has. The destination insert later looks
            ' up each of its columns by name in this DataTable, so every destination column must
            ' also exist in the source; source-only columns are never written.
            myCommand = New OleDbCommand("Select * From master1")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            ' With AcceptChangesDuringFill off, every filled row keeps RowState Added. Update only
            ' sends rows marked as changes, so without this line the rows would be Unchanged and
            ' nothing would be inserted.
            myDataAdapter.AcceptChangesDuringFill = False
            ' Fill opens the closed connection itself and closes it again afterwards. The whole
            ' table is held in memory until the write step finishes.
            myDataAdapter.Fill(masterdt)
        Finally
            ' Disposing in Finally releases the Access file even when Fill throws. There is no
            ' Catch, so the exception still propagates and ends the whole method.
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Master1 is emptied a second time, which removes the rows put in by the statement above.
        ' Its final contents come only from this adapter pass. The delete runs after the read, so
        ' a failed read would leave the destination table untouched.
        DatabaseHandles.Connection2.Execute("Delete From Master1")


        ' Connection2's connection string is reused as is. It therefore has to be a string
        ' OleDbConnection accepts, including a Provider entry, and the new connection is separate
        ' from Connection2's own session.
        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            ' This SELECT fetches no rows during Update. The builder runs it for schema only, to
            ' learn the destination's columns and key, and it shapes the INSERT's parameter list.
            myInsertCommand = New OleDbCommand("Select * From master1")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            ' A builder is tied to one adapter and to that adapter's SELECT. Each table therefore
            ' needs its own builder; one left over from an earlier table would produce an INSERT
            ' for the wrong table.
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            ' GetInsertCommand produces an INSERT with one positional parameter per destination
            ' column it writes. Each parameter's SourceColumn names the DataTable column whose
            ' value it takes from the current row.
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            ' This ties the generated INSERT explicitly to the same short-lived destination
            ' connection that the adapter's SELECT uses.
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Update goes through masterdt and issues one INSERT per Added row, then accepts each
            ' row. For example, 3 source rows lead to 3 INSERTs, and Master1 ends with 3 rows. An
            ' empty source sends nothing, so after the delete above Master1 stays empty.
            adp.Update(masterdt)
        Finally
            ' The destination connection is released whether or not Update succeeds. Rows inserted
            ' before a failing row are already stored, because no transaction wraps the INSERTs.
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try


        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterMiscInfo, like every later table, has no direct SQL insert. It is changed only
            ' by the delete and the adapter insert below.
            myCommand = New OleDbCommand("Select * From MasterMiscInfo")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            ' If Fill throws here, Master1 has already been replaced and MasterMiscInfo and every
            ' later table keep their old rows.
            myDataAdapter.Fill(miscdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The delete comes after the source connection has been disposed, so the source file is
        ' closed again before Connection2 changes any data.
        DatabaseHandles.Connection2.Execute("Delete From MasterMiscInfo")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterMiscInfo")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Parameter values are converted to the destination column types taken from the
            ' schema. A source value that cannot be converted makes Update throw at that row, and
            ' MasterMiscInfo keeps only the rows inserted before it.
            adp.Update(miscdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Only these ten columns are read from GridSetting. Any other destination columns take
            ' whatever the database supplies for a column left out of an INSERT.
            myCommand = New OleDbCommand("Select [SrNo],[Caption] ,[width] ,[GridID] ,[SeriesCode],[Visible],[DefaultValue],Defwidth,FldType,DefSeq From GridSetting")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(itemgrdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The delete removes whole rows, so values in GridSetting columns outside the ten-column
        ' list are lost, not kept.
        DatabaseHandles.Connection2.Execute("Delete From GridSetting")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            ' The destination SELECT names the same ten columns, so the builder's INSERT has
            ' exactly ten parameters, each matching a DataTable column. If the lists diverged, a
            ' destination column missing from itemgrdt would make Update throw.
            myInsertCommand = New OleDbCommand("Select [SrNo],[Caption] ,[width] ,[GridID] ,[SeriesCode],[Visible],[DefaultValue],Defwidth,FldType,DefSeq From GridSetting")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Each inserted GridSetting row holds the source's values for the listed columns,
            ' including SrNo as read.
            adp.Update(itemgrdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' SeriesConfig is copied with all of its source columns and no row filter.
            myCommand = New OleDbCommand("Select * From SeriesConfig")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(seriesdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Once this delete has run, SeriesConfig stays empty if the insert below fails on its
        ' first row.
        DatabaseHandles.Connection2.Execute("Delete From SeriesConfig")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From SeriesConfig")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' A source row that breaks a primary key or unique index on the destination makes
            ' Update throw at that row. The rows before it stay inserted, and the rest of
            ' SeriesConfig and every later table are not copied.
            adp.Update(seriesdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' SeriesConfig2 is read into QtyGrpdt. Only the variable name differs; the copy steps
            ' are the same as for every other table.
            myCommand = New OleDbCommand("Select * From SeriesConfig2")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(QtyGrpdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' SeriesConfig2 is cleared only after its source read has completed.
        DatabaseHandles.Connection2.Execute("Delete From SeriesConfig2")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From SeriesConfig2")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' A DBNull in QtyGrpdt is sent as a null, so a destination column that disallows nulls
            ' rejects that row and Update throws.
            adp.Update(QtyGrpdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' AccBudgetTarget is copied in full and without a filter.
            myCommand = New OleDbCommand("Select * From AccBudgetTarget")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(acbudtrgdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' This delete runs on Connection2 itself, while the following insert uses the separate
        ' connection opened from Connection2's connection string.
        DatabaseHandles.Connection2.Execute("Delete From AccBudgetTarget")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From AccBudgetTarget")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' The row count in AccBudgetTarget after this call equals the row count of acbudtrgdt,
            ' provided no row fails.
            adp.Update(acbudtrgdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterHelp is read whole from the source file.
            myCommand = New OleDbCommand("Select * From MasterHelp")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(helpdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The delete is unconditional, so MasterHelp rows that exist only in the destination are
        ' gone after this point.
        DatabaseHandles.Connection2.Execute("Delete From MasterHelp")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterHelp")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Update returns the number of rows it inserted. That value is not checked, so a short
            ' copy is only noticed through an exception.
            adp.Update(helpdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try


        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Only source rows with ItemGrpCode = 0 are read. For example, if the source holds 5
            ' ParameterConfig rows and 2 of them have ItemGrpCode 0, parconfdt gets those 2.
            myCommand = New OleDbCommand("Select * From ParameterConfig where ItemGrpCode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(parconfdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The delete has no filter, so every destination ParameterConfig row is removed, whatever
        ' its ItemGrpCode. In the example above, the table ends with just the 2 copied rows.
        DatabaseHandles.Connection2.Execute("Delete From ParameterConfig")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            ' The WHERE clause here only affects the schema the builder reads. Update inserts
            ' every row of parconfdt and does not re-check ItemGrpCode.
            myInsertCommand = New OleDbCommand("Select * From ParameterConfig where ItemGrpCode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            adp.Update(parconfdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' As with ParameterConfig, only PreDefineParameter rows whose ItemGrpCode is 0 come
            ' from the source.
            myCommand = New OleDbCommand("Select * From PreDefineParameter where ItemGrpCode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(defcnfpardt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' All PreDefineParameter rows are deleted, so rows with a nonzero ItemGrpCode do not
        ' survive in the destination.
        DatabaseHandles.Connection2.Execute("Delete From PreDefineParameter")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From PreDefineParameter where ItemGrpCode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' After this call the destination PreDefineParameter holds only rows with ItemGrpCode
            ' 0.
            adp.Update(defcnfpardt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Only MasterOpening rows with vchcode = 0 are read. Rows with any other vchcode are
            ' neither read nor kept.
            myCommand = New OleDbCommand("Select * From MasterOpening where vchcode = 0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(openingdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The unfiltered delete removes every destination MasterOpening row, including those with
        ' a nonzero vchcode, and none of those come back.
        DatabaseHandles.Connection2.Execute("Delete From MasterOpening")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterOpening where vchcode = 0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' If no source row has vchcode 0, openingdt is empty and MasterOpening is left with no
            ' rows.
            adp.Update(openingdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MultiCurrency is copied whole.
            myCommand = New OleDbCommand("Select * From MultiCurrency")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(multicurrdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' From this delete until Update finishes, MultiCurrency holds fewer rows than the source,
        ' and it stays that way if the insert throws.
        DatabaseHandles.Connection2.Execute("Delete From MultiCurrency")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MultiCurrency")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            adp.Update(multicurrdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' ItemCriticalLevel is copied whole, with no filter on the source.
            myCommand = New OleDbCommand("Select * From ItemCriticalLevel")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(itemcridt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' ItemCriticalLevel is cleared only once its source rows are already in memory.
        DatabaseHandles.Connection2.Execute("Delete From ItemCriticalLevel")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From ItemCriticalLevel")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' A failure here leaves every table before ItemCriticalLevel replaced and every table
            ' after it unchanged.
            adp.Update(itemcridt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' DisStructure is read with all of its columns.
            myCommand = New OleDbCommand("Select * From DisStructure")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(distdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The previous contents of DisStructure are removed here and are not kept anywhere for
        ' restoring.
        DatabaseHandles.Connection2.Execute("Delete From DisStructure")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From DisStructure")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' With no AcceptChanges call between Fill and Update, each row of distdt is still
            ' Added, so each one produces an INSERT.
            adp.Update(distdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterOptional is copied whole.
            myCommand = New OleDbCommand("Select * From MasterOptional")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(optdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterOptional is emptied before its rows are written back.
        DatabaseHandles.Connection2.Execute("Delete From MasterOptional")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterOptional")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' An empty optdt leaves MasterOptional with no rows.
            adp.Update(optdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterSTPTMultiTax is read into stpuncdt. The variable name does not match the table
            ' name, but the steps are the same.
            myCommand = New OleDbCommand("Select * From MasterSTPTMultiTax")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(stpuncdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Every existing MasterSTPTMultiTax row is removed.
        DatabaseHandles.Connection2.Execute("Delete From MasterSTPTMultiTax")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterSTPTMultiTax")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Each row inserted into MasterSTPTMultiTax carries the source values for every
            ' destination column, read by column name from stpuncdt.
            adp.Update(stpuncdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' TaxCateChangeTax is copied whole.
            myCommand = New OleDbCommand("Select * From TaxCateChangeTax")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(taxchngdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The source read has already completed and closed its connection when TaxCateChangeTax is
        ' cleared.
        DatabaseHandles.Connection2.Execute("Delete From TaxCateChangeTax")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From TaxCateChangeTax")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Rows are inserted in the order Fill returned them from the source.
            adp.Update(taxchngdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterOpnItem is read into masteropentmdt with no filter.
            myCommand = New OleDbCommand("Select * From MasterOpnItem")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(masteropentmdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterOpnItem is cleared without a condition.
        DatabaseHandles.Connection2.Execute("Delete From MasterOpnItem")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterOpnItem")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' A key violation on MasterOpnItem stops the copy here, leaving the MasterOpnItem rows
            ' that were already inserted and all later tables untouched.
            adp.Update(masteropentmdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterBinItem is copied whole.
            myCommand = New OleDbCommand("Select * From MasterBinItem")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(binitmdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The old MasterBinItem rows are discarded here.
        DatabaseHandles.Connection2.Execute("Delete From MasterBinItem")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterBinItem")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' After Update succeeds, each row of binitmdt has been accepted and its RowState is
            ' Unchanged.
            adp.Update(binitmdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Only ItemSerialNumer rows with Vchcode = 0 are read.
            myCommand = New OleDbCommand("Select * From ItemSerialNumer where Vchcode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(srdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Every ItemSerialNumer row is removed, including those with a nonzero Vchcode, so only
        ' the zero-Vchcode source rows remain afterwards.
        DatabaseHandles.Connection2.Execute("Delete From ItemSerialNumer")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            ' The destination WHERE clause only shapes the builder's schema query. It does not
            ' limit which srdt rows are inserted.
            myInsertCommand = New OleDbCommand("Select * From ItemSerialNumer where Vchcode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            adp.Update(srdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' BatchDetails rows are read into shftdt, limited to Vchcode = 0.
            myCommand = New OleDbCommand("Select * From BatchDetails where Vchcode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(shftdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Deleting all BatchDetails rows means that rows with a nonzero Vchcode are lost, not
        ' preserved.
        DatabaseHandles.Connection2.Execute("Delete From BatchDetails")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From BatchDetails where Vchcode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' BatchDetails ends with exactly the zero-Vchcode rows of the source, as long as no
            ' insert fails.
            adp.Update(shftdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' ItemMRPWiseDetails rows with Vchcode = 0 are read into mastershift. Only the
            ' variable name differs from the other blocks.
            myCommand = New OleDbCommand("Select * From ItemMRPWiseDetails where Vchcode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(mastershift)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Every ItemMRPWiseDetails row is cleared, whatever its Vchcode.
        DatabaseHandles.Connection2.Execute("Delete From ItemMRPWiseDetails")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From ItemMRPWiseDetails where Vchcode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' For example, if the source has 4 rows with Vchcode 0 and 9 rows with other values,
            ' ItemMRPWiseDetails ends with those 4 rows.
            adp.Update(mastershift)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Only ItemParameterDetails rows with Vchcode = 0 are copied.
            myCommand = New OleDbCommand("Select * From ItemParameterDetails where Vchcode=0")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(itemparamdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' The unfiltered delete leaves no ItemParameterDetails row with a nonzero Vchcode.
        DatabaseHandles.Connection2.Execute("Delete From ItemParameterDetails")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From ItemParameterDetails where Vchcode=0")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' This is the last Vchcode-filtered table; every table after it is copied in full.
            adp.Update(itemparamdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterMultiAlias is copied whole.
            myCommand = New OleDbCommand("Select * From MasterMultiAlias")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(multialiasdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterMultiAlias is cleared here.
        DatabaseHandles.Connection2.Execute("Delete From MasterMultiAlias")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterMultiAlias")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' A duplicate alias that breaks a unique index on the destination would make this
            ' Update throw partway through MasterMultiAlias.
            adp.Update(multialiasdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterCategory is copied whole.
            myCommand = New OleDbCommand("Select * From MasterCategory")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(mascatdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterCategory is emptied only after mascatdt has been filled.
        DatabaseHandles.Connection2.Execute("Delete From MasterCategory")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterCategory")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' After this call MasterCategory holds the same number of rows as the source table.
            adp.Update(mascatdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' CostCenterDetails is copied whole, with no Vchcode filter, unlike several tables
            ' above.
            myCommand = New OleDbCommand("Select * From CostCenterDetails")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(costcentdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' Every CostCenterDetails row is removed.
        DatabaseHandles.Connection2.Execute("Delete From CostCenterDetails")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From CostCenterDetails")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' If this insert fails, CostCenterDetails is left partly filled and the tables from
            ' BankRCOpn onward keep their old rows.
            adp.Update(costcentdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' BankRCOpn is copied whole.
            myCommand = New OleDbCommand("Select * From BankRCOpn")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(bankrcopndt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' BankRCOpn is cleared here.
        DatabaseHandles.Connection2.Execute("Delete From BankRCOpn")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From BankRCOpn")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' With no source rows, BankRCOpn is left empty after the delete above.
            adp.Update(bankrcopndt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MutiPriceList is read whole. The table name is used as it stands on both source and
            ' destination.
            myCommand = New OleDbCommand("Select * From MutiPriceList")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(mutipricedt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MutiPriceList is emptied before its rows are inserted again.
        DatabaseHandles.Connection2.Execute("Delete From MutiPriceList")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MutiPriceList")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Each row of mutipricedt becomes one INSERT.
            adp.Update(mutipricedt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterSerialNumer is copied whole.
            myCommand = New OleDbCommand("Select * From MasterSerialNumer")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(mastslnumdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterSerialNumer is cleared without a filter.
        DatabaseHandles.Connection2.Execute("Delete From MasterSerialNumer")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterSerialNumer")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' MasterSerialNumer is written before SerialNumerStructure. A failure here leaves
            ' SerialNumerStructure, MasterTDSConfig and Config with their old rows.
            adp.Update(mastslnumdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' SerialNumerStructure is copied whole.
            myCommand = New OleDbCommand("Select * From SerialNumerStructure")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(srsdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' SerialNumerStructure is cleared here.
        DatabaseHandles.Connection2.Execute("Delete From SerialNumerStructure")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From SerialNumerStructure")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' The inserted rows come from srsdt, filled a few steps earlier.
            adp.Update(srsdt)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' MasterTDSConfig is read into tdsconfig.
            myCommand = New OleDbCommand("Select * From MasterTDSConfig")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(tdsconfig)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' MasterTDSConfig is emptied after its read.
        DatabaseHandles.Connection2.Execute("Delete From MasterTDSConfig")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From MasterTDSConfig")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Conversion, null or key errors on MasterTDSConfig stop the method before Config is
            ' touched.
            adp.Update(tdsconfig)
        Finally
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

        myDataConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD;Data Source=" & DBConn & ";")
        Try
            ' Config is the last table copied, so it is replaced only if every earlier table went
            ' through without an exception.
            myCommand = New OleDbCommand("Select * From Config")
            myCommand.Connection = myDataConnection
            myDataAdapter = New OleDbDataAdapter(myCommand)
            myDataAdapter.AcceptChangesDuringFill = False
            myDataAdapter.Fill(compdt)
        Finally
            If myDataConnection IsNot Nothing Then
                myDataConnection.Dispose()
            End If
        End Try
        ' All Config rows are deleted, so after this point the destination's configuration rows
        ' exist only in compdt until the insert below runs.
        DatabaseHandles.Connection2.Execute("Delete From Config")


        myConnection = New OleDbConnection(DatabaseHandles.Connection2.ConnectionString)
        Try
            myInsertCommand = New OleDbCommand("Select * From Config")
            myInsertCommand.Connection = myConnection
            adp = New OleDbDataAdapter(myInsertCommand)
            Dim myInsertCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(adp)
            myCommand = myInsertCommandBuilder.GetInsertCommand()
            myCommand.Connection = myConnection
            adp.InsertCommand = myCommand
            ' Once this Update succeeds, every table in the list holds the source's rows, filtered
            ' where a WHERE clause applies.
            adp.Update(compdt)
        Finally
            ' Disposing this last destination connection leaves Connection2 as the only connection
            ' still open to the company database.
            If myConnection IsNot Nothing Then
                myConnection.Dispose()
            End If
        End Try

    End Sub

End Class
