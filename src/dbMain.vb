' Moves the data of an older Access (.mdb) database into the SQLite database in the shared
' program-data folder, after first saving two timestamped copies of that SQLite file. The user
' must first pick the old file, which is only allowed once the SQLite file exists. The start
' button then makes the copies and calls getOldDbData, which reads each table named in tblArray
' over Jet OLE DB and hands its rows to a matching convert function. Each convert function empties
' its target table through clearDataTable and inserts the rows one at a time on its own SQLite
' connection. If a table fails or an exception escapes, resetDb puts a pre-conversion copy back;
' otherwise the file is vacuumed, two registry values are set and the form closes.
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.OleDb
Imports System.Data.SQLite

Public Class dbMain
    Dim ParentKey As RegistryKey = Registry.ClassesRoot
    Dim KeyVal As String = "ActiveDx\C22"
    Dim h1 As String = "h1"
    ''' <summary>
    ''' Running value for the progress bar, raised by 10 per processed table in getOldDbData; it is
    ''' a field and nothing here resets it, so a second run in the same form starts from where the
    ''' first stopped.
    ''' </summary>
    Dim progressSize As Int32 = 0
    ''' <summary>
    ''' Path of the copy that resetDb restores from and, after a successful restore, deletes; it
    ''' stays empty until the start button has made the copies.
    ''' </summary>
    Dim newDbBackupFile As String = ""
    ''' <summary>
    ''' Set only when the user confirms a file in the open dialog; while it is False the start
    ''' button only warns and does nothing else.
    ''' </summary>
    Dim haveOldDB As Boolean = False
    Dim cnvMsg As String = "Convecto DB Conversion"
    ' C:\ProgramData\TorvaRen Systems\Convecto on Windows; the database, its backups and resetDb's files are here.
    Dim cnvDataDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TorvaRen Systems", "Convecto")
    ''' <summary>
    ''' Instance field initializers run in declaration order, so cnvDataDir must stay above this
    ''' line, and this line above newDbConnectionString, which embeds it.
    ''' </summary>
    Dim cnv3_DataDB As String = Path.Combine(cnvDataDir, "cnvSQLDB.mxdb")
    ''' <summary>
    ''' Second pre-conversion copy; nothing in this class restores or deletes it, so it is kept
    ''' after both success and failure.
    ''' </summary>
    Dim cnvBkUpStr As String = ""
    Dim oldDbFileName As String = ""
    ''' <summary>
    ''' Filled in by getOldDbData just before the Access connection is opened.
    ''' </summary>
    Dim oldDbConnectionString As New OleDbConnectionStringBuilder
    ''' <summary>
    ''' Every SQLite connection in this class is built from this string, so all clearing, inserting
    ''' and vacuuming act on cnv3_DataDB.
    ''' </summary>
    Dim newDbConnectionString As String = "Data Source =" + cnv3_DataDB + "; Version =3;"

    ''' <summary>
    ''' One Access connection for the whole run; getOldDbData opens it and closes it on the success,
    ''' failure and exception paths.
    ''' </summary>
    Dim oldDbConn As New OleDbConnection()
    ''' <summary>
    ''' Replaced by a fresh DataSet for each table read.
    ''' </summary>
    Dim oldTmpDS As New DataSet
    ''' <summary>
    ''' Processing order for getOldDbData; each entry names both the table read from the old file
    ''' and the target of the matching convert function (except that the themeLookup pair is swapped
    ''' there), and each entry adds one step to the progress bar.
    ''' </summary>
    Dim tblArray() As String = {"sampleData", "cnvData", "lookupData1", _
                                "lookupData2", "theme", "themeColNames", _
                                "themeLookup", "themeLookup2", "themeNotes"}

    Private Sub dbMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Forces a garbage collection as the form closes, so connections and readers not disposed
        ' explicitly are collected then.
        GC.Collect()
    End Sub

    Private Sub dbMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub buttonOldDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOldDB.Click
        'if the version 3 db exists, have the user locate the old v1.0+ DB

        Dim connect As Boolean
        Dim msg As String
        Dim result As DialogResult
        msg = "The Convecto version 3 database does not seem to exist at: " + cnv3_DataDB + " -- " + "cannot update."
        ' The old file can only be chosen once the SQLite file exists, because the conversion
        ' backs that file up and writes into it.
        connect = FileExists(cnv3_DataDB)
        If connect = True Then
            result = OpenOldDbDialog.ShowDialog()
            ' Cancelling the dialog leaves haveOldDB and oldDbFileName as they were, so an earlier
            ' choice still stands.
            If result = Windows.Forms.DialogResult.OK Then
                Me.oldDbFileName = OpenOldDbDialog.FileName
                Me.foundOldDbBox.Text = "Database to be converted is: " & oldDbFileName
                Me.haveOldDB = True
            End If
            OpenOldDbDialog.Dispose()
        Else
            MsgBox(msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
    End Sub 'buttonOldDB_Click

    Private Sub buttonStartConversion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonStartConversion.Click
        ' first save backup copies of the new cnv database
        Dim backFileStr As String
        ' Timestamp in the pattern MMddyyyy.HHmm; Now is called again for each piece of both
        ' names, so a minute boundary between calls can give the two copies different times.
        Dim dateTimeNow As String = Format(Now(), "MMddyyyy") + "." + Format(Now(), "HHmm")
        If haveOldDB = True Then
            'tag the copy of the new db
            ProgressBar.Visible = True
            ' First copy, named cnvDbPreUpdateBkUp plus a six-digit MMddyy date, a dash, HHmm and
            ' .bak, inside the sql_backup folder.
            cnvBkUpStr = Path.Combine(cnvDataDir, "sql_backup", "cnvDbPreUpdateBkUp") _
                         + (Format(Now(), "MMddyy")) + "-" + Format(Now(), "HHmm") + ".bak"

            ' Second copy, whose name ends in the eight-digit date, a dot and HHmm; this is the
            ' one resetDb restores.
            backFileStr = Path.Combine(cnvDataDir, "sql_backup", "cnvSQLDB.mxdb.update.") _
                + dateTimeNow
            ' Overwrite is True, so a second run within the same minute replaces the earlier
            ' copies instead of failing. Both copies are taken before any table is touched, so a
            ' restore gets the file as it was before the run.
            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(Me.cnv3_DataDB, backFileStr, True)
            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(Me.cnv3_DataDB, cnvBkUpStr, True)
            ' Recorded for resetDb, which restores from this path.
            newDbBackupFile = backFileStr

            ' The whole conversion runs on the UI thread; the progress bar is updated between
            ' tables.
            getOldDbData(oldDbFileName)
        Else
            MsgBox("Must select the old database first...", _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, _
                   cnvMsg)

        End If
    End Sub 'buttonStartConversion_Click

    Private Sub buttonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonExit.Click
        Me.Close()
    End Sub

    Private Sub getOldDbData(ByVal dbLoc As String)
        Dim tbl As String
        Dim dr As DataTableReader
        Dim success As Boolean = False
        Dim msg As String = ""
        ' Jet 4.0 reads .mdb files and is only available to 32-bit processes, so Open fails in a
        ' 64-bit process; that failure lands in the Catch below, which runs resetDb.
        oldDbConnectionString("Provider") = "Microsoft.Jet.OLEDB.4.0"
        oldDbConnectionString("Data Source") = dbLoc
        oldDbConnectionString("User Id") = "admin"
        oldDbConn.ConnectionString = oldDbConnectionString.ToString
        Try
            'open connection to the original (1.0+) version cnvDB.mdb database
            oldDbConn.Open()
            ' Tables are handled strictly in tblArray order, each through read, then convert or
            ' clear, then a progress step.
            For Each tbl In tblArray

                ' The source tables of the themeLookup pair are swapped: rows read from the old
                ' themeLookup2 are written by convertThemeLookup into themeLookup, and rows from
                ' the old themeLookup go to themeLookup2. An empty source still clears the target
                ' under the loop's own name.
                If tbl = "themeLookup" Then
                    oldTmpDS = getOldData(oldDbConn, "themeLookup2")
                    dr = oldTmpDS.CreateDataReader
                ElseIf tbl = "themeLookup2" Then
                    oldTmpDS = getOldData(oldDbConn, "themeLookup")
                    dr = oldTmpDS.CreateDataReader
                Else
                    oldTmpDS = getOldData(oldDbConn, tbl)
                    dr = oldTmpDS.CreateDataReader
                End If
                ' An empty source, including one getOldData could not read, empties the target so
                ' it keeps none of its earlier rows. success is left unchanged here; only a table
                ' with rows sets it.
                If dr.HasRows = False Then
                    clearDataTable(tbl)
                Else
                    ' Each convert function shows its own error message and returns False, so the
                    ' loop only needs the Boolean.
                    Select Case tbl
                        Case "cnvData"
                            success = convertCnvData(dr)
                        Case "lookupData1"
                            success = convertLookupData1(dr)
                        Case "lookupData2"
                            success = convertLookupData2(dr)
                        Case "sampleData"
                            success = convertSampleData(dr)
                        Case "theme"
                            success = convertTheme(dr)
                        Case "themeColNames"
                            success = convertThemeColNames(dr)
                        Case "themeLookup"
                            success = convertThemeLookup(dr)
                        Case "themeLookup2"
                            success = convertThemeLookup2(dr)
                        Case "themeNotes"
                            success = convertThemeNotes(dr)
                    End Select
                    ' On the first failing table the remaining tables are skipped; the restore
                    ' below replaces the whole file, so their state does not matter.
                    If success = False Then
                        Exit For
                    End If

                End If
                ' Example: with a Maximum of 100, the nine tables take the bar to 90. The check
                ' stops the value from growing once it has reached Maximum.
                If progressSize < ProgressBar.Maximum Then
                    progressSize += 10
                End If
                ProgressBar.Value = progressSize

            Next tbl
            ' At this point success is the result of the last table that had rows.
            If Not success Then
                MsgBox("Data conversion not completed due to a conversion error" + _
                       " in one of the tables, putting the original v3 data file back...", MsgBoxStyle.OkOnly, cnvMsg)
                If oldDbConn.State = ConnectionState.Open Then
                    oldDbConn.Close()
                End If
                ' The returned Boolean is not used here; resetDb reports its own errors to the
                ' user.
                resetDb()
                Exit Sub
            End If
            ' Reached only after every table with rows converted; cleanUpSQLiteDB swallows its own
            ' errors, so a failed vacuum does not stop the registry writes.
            cleanUpSQLiteDB()
            ' Marks the update under HKLM; setKeyValue drops any error, including a missing key or
            ' no write access, so these values may not be written and no message says so.
            setKeyValue(Registry.LocalMachine, "SOFTWARE\TorvaRen Systems\Convecto3", "Database Updated", 1)
            setKeyValue(Registry.LocalMachine, "SOFTWARE\TorvaRen Systems\Convecto3", "Updated Date", Now.ToString)
            msg = "All data from the version 1.0+ database" + vbCrLf + _
                   "(" + oldDbFileName + ")" + vbCrLf + _
                   "had been moved to the new version 3.2+ database.  " + vbCrLf + _
                   "Convecto will start with the first theme listed if there" + _
                   " is more than one theme in the database."

            MsgBox(msg, MsgBoxStyle.Information, cnvMsg)

            ' The form closes only after the success message is dismissed.
            Me.Close()

        Catch e As Exception
            ' Reached by exceptions not caught inside the convert functions, such as the Access
            ' file failing to open or the progress bar rejecting a value.
            msg = "An error occured while converting, " + _
                  "the error was:  " + e.Message + vbCrLf + _
                  "putting the original v3 data file back..."
            MsgBox(msg, MsgBoxStyle.OkOnly, cnvMsg)
            If oldDbConn.State = ConnectionState.Open Then
                oldDbConn.Close()
            End If
            resetDb()
        End Try
        ' Covers the success path, where Me.Close does not close the Access connection.
        If oldDbConn.State = ConnectionState.Open Then
            oldDbConn.Close()
        End If

    End Sub

    ''' <summary>
    ''' Puts the copy taken before conversion back in place of the new database. Returns True only
    ''' if every step below completed; an error is shown to the user with the backup copy's path.
    ''' </summary>
    Function resetDb() As Boolean
        'Previous version of this just copied the older version of the file.
        'Copying files leads to a lock read error for Windows 7.  To solve this, file
        'copy was replaced with file renames.

        Dim success As Boolean = False
        ' The current directory is changed below and must be put back afterwards, so it is saved
        ' first.
        Dim curDir As String
        Dim tmpFName As String
        curDir = Microsoft.VisualBasic.FileIO.FileSystem.CurrentDirectory

        ' The backup is copied to a temp name first, so the backup file itself is untouched if a
        ' later step fails.
        tmpFName = Path.Combine(cnvDataDir, "tempDb.file")
        Try
            'copy the backup file to a temp file
            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(newDbBackupFile, tmpFName, True)
            ' RenameFile and DeleteFile resolve the bare file names below against the current
            ' directory, so it must point at the database folder first. It is put back after the
            ' delete, or on an error.
            Microsoft.VisualBasic.FileIO.FileSystem.CurrentDirectory = cnvDataDir

            'rename the new DB and the temp DB file
            Microsoft.VisualBasic.FileIO.FileSystem.RenameFile("cnvSQLDB.mxdb", "oldDB_Renamed.mxdb")
            ' After the first rename the live name is free, so the temp copy can take it; if this
            ' rename fails, the database exists only as oldDB_Renamed.mxdb and the message in the
            ' Catch gives the backup's path.
            Microsoft.VisualBasic.FileIO.FileSystem.RenameFile("tempDb.file", "cnvSQLDB.mxdb")

            'clean up the renamed new DB and file rename directory to original
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile("oldDB_Renamed.mxdb")
            'restore directory to original dir
            Microsoft.VisualBasic.FileIO.FileSystem.CurrentDirectory = curDir
            ' The backup is deleted only after the restored file is in place under the live name.
            If File.Exists(newDbBackupFile) Then
                File.Delete(newDbBackupFile)
            End If


            ' Reached only when every rename and delete above succeeded.
            success = True
        Catch e1 As Exception
            ' Put back here as well, since an error can occur after the directory was changed.
            Microsoft.VisualBasic.FileIO.FileSystem.CurrentDirectory = curDir
            MsgBox("The original v3 data file could not be put back, the error was:  " + e1.Message + vbCrLf + _
                   "the copy taken before the update is: " + newDbBackupFile, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End Try
        ' Callers in this class ignore this value.
        Return success
    End Function

    '***************************
    Function getOldData(ByVal dbConn As OleDbConnection, ByVal tbl As String) As DataSet
        ' tbl only comes from the fixed table names in getOldDbData, and it is concatenated into
        ' the SQL text.
        Dim sqlSelect = ("Select * From " & tbl)
        Dim tblDS As New DataSet
        Try

            Dim da = New OleDbDataAdapter(sqlSelect, dbConn)
            ' Fill creates a DataTable named after tbl holding every row of the source table.
            da.Fill(tblDS, tbl)
            da.Dispose()
        Catch e As Exception
            ' On any error, for example a table missing from the old file, the DataSet is emptied
            ' and returned, so the caller treats the table as having no rows instead of stopping.
            tblDS.Clear()
        End Try
        Return tblDS
    End Function

    ''' <summary>
    ''' Copies every remaining row of dr into cnvData and returns True only when the clear and all
    ''' inserts succeeded; on failure it shows its own message and returns False. The other convert
    ''' functions below follow the same steps with their own column lists.
    ''' </summary>
    Function convertCnvData(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        ' The target is emptied first, on a separate connection that clearDataTable closes before
        ' this one is opened.
        If clearDataTable("cnvData") Then
            Try
                conn.Open()
                ' Using closes conn when the block ends, including when an insert throws.
                Using conn
                    With cmd
                        'By default, command type is 'Text'
                        .Connection = conn
                        .CommandType = CommandType.Text
                        ' Source columns are read by position, so the old table's column order
                        ' must match the column list below. Each row is its own statement with no
                        ' transaction, so a failure partway keeps the rows already inserted; the
                        ' caller then restores the whole file.
                        While dr.Read
                            sqlstr = "INSERT INTO cnvData (themeCode, idCode, SeqNum, subSeq, fLookup1, fLookup2, fDate, numValue, tFld1, Searchkey, Notes, Notes2)"
                            sqlstr += " VALUES (@01, @02, @03, @04, @05, @06, @07, @08, @09, @10, @11, @12)"
                            ' Cleared for each row; without it AddWithValue would add a second set
                            ' of @01 to @12 to the same command.
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            ' ToString turns DBNull into an empty string, so most columns get an
                            ' empty string instead of NULL; the first and eighth values are passed
                            ' as read and keep their type, including DBNull.
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1).ToString)
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .Parameters.AddWithValue("@04", dr.Item(3).ToString)
                            .Parameters.AddWithValue("@05", dr.Item(4).ToString)
                            .Parameters.AddWithValue("@06", dr.Item(5).ToString)
                            .Parameters.AddWithValue("@07", dr.Item(6).ToString)
                            .Parameters.AddWithValue("@08", dr.Item(7))
                            .Parameters.AddWithValue("@09", dr.Item(8).ToString)
                            .Parameters.AddWithValue("@10", dr.Item(9).ToString)
                            .Parameters.AddWithValue("@11", dr.Item(10).ToString)
                            .Parameters.AddWithValue("@12", dr.Item(11).ToString)
                            .ExecuteNonQuery()
                        End While

                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                ' The message is shown here; the caller only sees False.
                fail = "Error updating the main cnvData table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else
            fail = "Error removing existing data in the main cnvData table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success

    End Function

    Function convertLookupData1(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        ' SQLite matches table names without regard to case, so LookupData1 clears the lookupData1
        ' table.
        If clearDataTable("LookupData1") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            sqlstr = "INSERT INTO lookupData1 (themeCode, tLookup1)"
                            sqlstr += " VALUES (@01, @02)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            ' Only the first value keeps its original type; the second is stored
                            ' as a string, an empty one for a null.
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1).ToString)
                            .ExecuteNonQuery()
                        End While

                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the lookupData1 table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error message
            fail = "Error removing existing data in the main lookupData1 table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertLookupData2(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("lookupData2") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            sqlstr = "INSERT INTO lookupData2 (themeCode, tLookup2)"
                            sqlstr += " VALUES (@01, @02)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            ' Same mapping as lookupData1: the first value as read, the second as
                            ' a string.
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1).ToString)
                            .ExecuteNonQuery()
                        End While

                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the lookupData2 table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error message
            fail = "Error removing existing data in the main lookupData2 table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertSampleData(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("sampleData") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            ' Thirteen positional columns; the first, second and ninth values keep
                            ' their original type, every other value is stored as a string.
                            sqlstr = "INSERT INTO sampleData (countryCode, themeCode,idCode, seq, subseq, sLookup1, sLookup2, sdate, nval, ts1, skey, note1, note2)"
                            sqlstr += " VALUES (@01, @02, @03, @04, @05, @06, @07, @08, @09, @10, @11, @12, @13)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1))
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .Parameters.AddWithValue("@04", dr.Item(3).ToString)
                            .Parameters.AddWithValue("@05", dr.Item(4).ToString)
                            .Parameters.AddWithValue("@06", dr.Item(5).ToString)
                            .Parameters.AddWithValue("@07", dr.Item(6).ToString)
                            .Parameters.AddWithValue("@08", dr.Item(7).ToString)
                            .Parameters.AddWithValue("@09", dr.Item(8))
                            .Parameters.AddWithValue("@10", dr.Item(9).ToString)
                            .Parameters.AddWithValue("@11", dr.Item(10).ToString)
                            .Parameters.AddWithValue("@12", dr.Item(11).ToString)
                            .Parameters.AddWithValue("@13", dr.Item(12).ToString)
                            .ExecuteNonQuery()
                        End While
                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the main sampleData table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main sampleData table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertTheme(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("theme") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            ' Fifteen positional columns; the first, second and eleventh values
                            ' keep their original type, the rest are stored as strings.
                            sqlstr = "INSERT INTO theme (countryCode, themeCode, themeName, id, seq, subseq, lookup1, lookup2, sdate, nval, tf1, skey, note1, note2, mainTitle)"
                            sqlstr += " VALUES (@01, @02, @03, @04, @05, @06, @07, @08, @09, @10, @11, @12, @13, @14, @15)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1))
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .Parameters.AddWithValue("@04", dr.Item(3).ToString)
                            .Parameters.AddWithValue("@05", dr.Item(4).ToString)
                            .Parameters.AddWithValue("@06", dr.Item(5).ToString)
                            .Parameters.AddWithValue("@07", dr.Item(6).ToString)
                            .Parameters.AddWithValue("@08", dr.Item(7).ToString)
                            .Parameters.AddWithValue("@09", dr.Item(8).ToString)
                            .Parameters.AddWithValue("@10", dr.Item(9).ToString)
                            .Parameters.AddWithValue("@11", dr.Item(10))
                            .Parameters.AddWithValue("@12", dr.Item(11).ToString)
                            .Parameters.AddWithValue("@13", dr.Item(12).ToString)
                            .Parameters.AddWithValue("@14", dr.Item(13).ToString)
                            .Parameters.AddWithValue("@15", dr.Item(14).ToString)
                            .ExecuteNonQuery()
                        End While
                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the main theme table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main theme table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertThemeColNames(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("themeColNames") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            ' ThemeColNames reaches the themeColNames table because SQLite table
                            ' names ignore case; only the first value keeps its type, the other
                            ' fourteen are stored as strings.
                            sqlstr = "INSERT INTO ThemeColNames (themeCode, themeName, c1,c2,c3,c4,c5,c6,c7,c8,c9,c10,c11,themeTitle,dateFormat)"
                            sqlstr += " VALUES (@01, @02, @03, @04, @05, @06, @07, @08, @09, @10, @11, @12, @13, @14, @15 )"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1).ToString)
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .Parameters.AddWithValue("@04", dr.Item(3).ToString)
                            .Parameters.AddWithValue("@05", dr.Item(4).ToString)
                            .Parameters.AddWithValue("@06", dr.Item(5).ToString)
                            .Parameters.AddWithValue("@07", dr.Item(6).ToString)
                            .Parameters.AddWithValue("@08", dr.Item(7).ToString)
                            .Parameters.AddWithValue("@09", dr.Item(8).ToString)
                            .Parameters.AddWithValue("@10", dr.Item(9).ToString)
                            .Parameters.AddWithValue("@11", dr.Item(10).ToString)
                            .Parameters.AddWithValue("@12", dr.Item(11).ToString)
                            .Parameters.AddWithValue("@13", dr.Item(12).ToString)
                            .Parameters.AddWithValue("@14", dr.Item(13).ToString)
                            .Parameters.AddWithValue("@15", dr.Item(14).ToString)
                            .ExecuteNonQuery()
                        End While
                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the main ThemeColNames table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main ThemeColNames table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertThemeLookup(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("themeLookup") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        ' Fed with the rows of the old themeLookup2 table, because getOldDbData
                        ' swaps the pair.
                        While dr.Read
                            sqlstr = "INSERT INTO themeLookup (countryCode,themeCode, lookupVal)"
                            sqlstr += " VALUES (@01, @02, @03)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1))
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .ExecuteNonQuery()
                        End While
                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the themeLookup table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main themeLookup table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertThemeLookup2(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("themeLookup2") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        ' Fed with the rows of the old themeLookup table, because getOldDbData
                        ' swaps the pair.
                        While dr.Read
                            sqlstr = "INSERT INTO themeLookup2 (countryCode,themeCode, tLookup)"
                            sqlstr += " VALUES (@01, @02, @03)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1))
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .ExecuteNonQuery()
                        End While
                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the themeLookup2 table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main themeLookup2 table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Function convertThemeNotes(ByVal dr As DataTableReader) As Boolean
        Dim fail As String
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Dim sqlstr As String = ""
        If clearDataTable("themeNotes") Then
            Try
                conn.Open()
                Using conn
                    With cmd
                        .Connection = conn
                        .CommandType = CommandType.Text
                        While dr.Read
                            ' The first two values keep their original type; subject, date and
                            ' note text are stored as strings, so the date goes in as its string
                            ' form.
                            sqlstr = "INSERT INTO themeNotes (themeCode, notePriority, noteSubject, noteDate, noteData)"
                            sqlstr += " VALUES (@01, @02, @03, @04, @05)"
                            .Parameters.Clear()
                            .CommandText = sqlstr
                            .Parameters.AddWithValue("@01", dr.Item(0))
                            .Parameters.AddWithValue("@02", dr.Item(1))
                            .Parameters.AddWithValue("@03", dr.Item(2).ToString)
                            .Parameters.AddWithValue("@04", dr.Item(3).ToString)
                            .Parameters.AddWithValue("@05", dr.Item(4).ToString)
                            .ExecuteNonQuery()
                        End While

                    End With
                End Using
                success = True
                cmd.Dispose()
            Catch e As Exception
                fail = "Error updating the main themeNotes table, error was: " + e.Message
                MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
            End Try
        Else 'clear error
            fail = "Error removing existing data in the main themeNotes table."
            MsgBox(fail, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, cnvMsg)
        End If
        Return success
    End Function

    Sub cleanUpSQLiteDB()
        'vaccumb the DB down removing the old field
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        ' Errors are swallowed here; the caller carries on to the registry writes either way.
        Try
            conn.Open()
            Using conn
                With cmd
                    'By default, command type is 'Text'
                    .Connection = conn
                    .CommandType = CommandType.Text
                    'removing the deleted column space
                    .CommandText = "vacuum;"
                    ' VACUUM rebuilds the database file and gives back the space left free by the
                    ' DELETEs in clearDataTable.
                    .ExecuteNonQuery()
                    .Dispose()
                End With
            End Using
        Catch e As Exception
        End Try
    End Sub

    '****************************************************************

    Function clearDataTable(ByVal tbl As String) As Boolean
        ' Returns True only once the DELETE has run; any error, such as a missing table, leaves it
        ' False, and the convert functions then report the failure and skip the table.
        Dim success As Boolean = False
        Dim cmd As New SQLiteCommand()
        Dim conn As New SQLiteConnection(newDbConnectionString)
        Try
            conn.Open()
            Using conn
                With cmd
                    'By default, command type is 'Text'
                    .Connection = conn
                    .CommandType = CommandType.Text
                    'first time around, we need to delete the existing table data
                    'delete ALL of the existing table data to start clean"
                    .CommandText = "DELETE FROM " & tbl
                    ' Removes every row of the table, since no WHERE clause is given.
                    .ExecuteNonQuery()
                    .Dispose()
                    success = True
                End With
                cmd.Dispose()
            End Using
        Catch e As Exception
        End Try


        Return success


    End Function

    '************************************

    Sub setKeyValue(ByVal ParentKey As RegistryKey, ByVal SubKey As String, _
                 ByVal ValueName As String, _
                 ByVal Value As Object)
        Dim key As RegistryKey

        Try
            ' OpenSubKey returns Nothing when the key does not exist, so SetValue then throws and
            ' the Catch drops the error: the value is only written into an existing key, and only
            ' when the process may write there.
            key = ParentKey.OpenSubKey(SubKey, True)
            key.SetValue(ValueName, Value)
            key.Close()
        Catch e As Exception
        End Try
    End Sub


End Class
