''' <summary>
''' These tests run dbMain through its form, as a user runs it. They share the version 3
''' database folder, so they stay in this one class and run one after another.
''' </summary>
Public Class dbMainTests
    ''' <summary>
    ''' Every path below sits under the machine-wide application data folder, and dbMain's messages
    ''' name the same file, so this file, the backup folder and the registry key are the shared
    ''' state that forces these tests to run one after another.
    ''' </summary>
    Private Shared ReadOnly dataDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TorvaRen Systems", "Convecto")
    Private Shared ReadOnly v3File As String = Path.Combine(dataDir, "cnvSQLDB.mxdb")
    Private Shared ReadOnly backupDir As String = Path.Combine(dataDir, "sql_backup")
    Private Const v3Key As String = "SOFTWARE\TorvaRen Systems\Convecto3"

    ''' <summary>Makes an empty version 3 database from the shipped schema, with no backups.</summary>
    Private Shared Sub MakeV3Database()
        ' Deleting and recreating the backup folder leaves it empty, so later counts of backup
        ' files see only what the current test's conversion wrote.
        If Directory.Exists(backupDir) Then Directory.Delete(backupDir, True)
        Directory.CreateDirectory(backupDir)
        ' File.Delete does nothing when the file is absent, so a first run works too; with the
        ' file gone, SQLite creates a fresh one when Execute opens it.
        File.Delete(v3File)
        ' The schema script is copied beside the test assembly and run as one batch.
        Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cnvSQLDB.sql")))
    End Sub

    ''' <summary>
    ''' Each call opens and disposes its own connection, so no test connection stays open on the
    ''' file while dbMain works on it.
    ''' </summary>
    Private Shared Sub Execute(ByVal sql As String)
        Using conn As New SQLiteConnection("Data Source=" + v3File)
            conn.Open()
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each row becomes its columns' text joined by "|". A row of 1 and Alpha gives "1|Alpha", and
    ''' a NULL column gives an empty segment, because DBNull's text is empty. The tests can then
    ''' compare whole tables as string arrays.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using conn As New SQLiteConnection("Data Source=" + v3File)
            conn.Open()
            Using cmd As New SQLiteCommand(sql, conn), reader = cmd.ExecuteReader()
                While reader.Read()
                    rows.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i).ToString())))
                End While
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>Shows dbMain with an old database chosen, as the file dialog's OK leaves it.</summary>
    Private Shared Function ShowWithOldDb(ByVal fixture As String) As dbMain
        Dim form As New dbMain()
        form.Show()
        ' These two private fields are set by reflection in place of the file dialog. The path
        ' points into the fixtures folder beside the test assembly, and haveOldDB marks the
        ' selection as made.
        GetType(dbMain).GetField("oldDbFileName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "fixtures", fixture))
        GetType(dbMain).GetField("haveOldDB", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, True)
        Return form
    End Function

    <Fact>
    Sub StartShowsTheMainWindow()
        UiThread.Run(
            Sub()
                ' OnCreateMainForm is protected, so it is called by reflection. The test then gets
                ' the same main form that start-up creates, without running a message loop.
                Dim app As New Global.dbUpdate.My.MyApplication()
                GetType(Global.dbUpdate.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
                Dim form = Assert.IsType(Of dbMain)(app.GetType().GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app))
                form.Show()
                ' Checks the form's intro text and that the logo image loaded at 50 by 50 pixels.
                Assert.Contains("version 3 database", form.TextBox1.Text)
                Assert.Equal(New Drawing.Size(50, 50), form.logoPictureBox.Image.Size)
                form.Close()
            End Sub)
    End Sub

    <Fact>
    Sub ExitClosesTheWindow()
        UiThread.Run(
            Sub()
                Dim form As New dbMain()
                form.Show()
                ' Closing a form shown with Show disposes it, so IsDisposed shows that Exit closed
                ' the window.
                form.buttonExit.PerformClick()
                Assert.True(form.IsDisposed)
            End Sub)
    End Sub

    <Fact>
    Sub SelectWithoutV3DatabaseSaysSoAndSelectsNothing()
        UiThread.Run(
            Sub()
                ' With no version 3 file, the click should show one message naming the expected
                ' path. The form must neither fill the found box nor mark a selection.
                File.Delete(v3File)
                Dim form As New dbMain()
                form.Show()
                Dim messages = UiThread.ClickAndReadBoxes(form.buttonOldDB)
                Assert.Equal({"The Convecto version 3 database does not seem to exist at: " + v3File + " -- cannot update."}, messages)
                Assert.Equal("", form.foundOldDbBox.Text)
                Assert.False(CBool(GetType(dbMain).GetField("haveOldDB", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                form.Close()
            End Sub)
    End Sub

    <Fact>
    Sub ConvertWithoutSelectionTakesNoBackup()
        UiThread.Run(
            Sub()
                MakeV3Database()
                Dim form As New dbMain()
                form.Show()
                ' haveOldDB is still False, so the click should only complain; the empty backup
                ' folder shows that no backup was taken before that check.
                Assert.Equal({"Must select the old database first..."}, UiThread.ClickAndReadBoxes(form.buttonStartConversion))
                Assert.Empty(Directory.GetFiles(backupDir))
                form.Close()
            End Sub)
    End Sub

    <Fact>
    Sub ConvertMovesEveryOldRowIntoV3()
        UiThread.Run(
            Sub()
                MakeV3Database()
                ' Recreating the key empty means the "Database Updated" and "Updated Date" values
                ' checked at the end can only come from this conversion.
                Registry.LocalMachine.DeleteSubKey(v3Key, False)
                Registry.LocalMachine.CreateSubKey(v3Key).Close()
                Dim form = ShowWithOldDb("cnvDB.mdb")
                Dim messages = UiThread.ClickAndReadBoxes(form.buttonStartConversion)

                ' A successful conversion shows one message that names the old database path in
                ' brackets, and the form then closes itself.
                Assert.Contains("(" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "fixtures", "cnvDB.mdb") + ")", Assert.Single(messages))
                Assert.True(form.IsDisposed)
                ' The expected rows check that commas and double quotes inside text survive, as do
                ' numbers such as 7.25 and -3.
                Assert.Equal({"GB|1|ID001|S01|SS1|Alpha|North|2001-02-03|12.5|TS-A|KEY-A|Smith, John|first note2",
                              "FR|2|ID002|S02|SS2|Beta|South|2002-03-04|7.25|TS-B|KEY-B|He said ""hi""|second note2",
                              "DE|1|ID003|S03|SS3|Gamma|East|2003-04-05|-3|TS-C|KEY-C|third note1|third note2"}, Query("SELECT * FROM sampleData"))
                Assert.Equal({"n2-one", "n2-two"}, Query("SELECT Notes2 FROM cnvData"))
                Assert.Equal({"1|Alpha", "2|Beta"}, Query("SELECT * FROM lookupData1"))
                Assert.Equal({"1|North", "2|South"}, Query("SELECT * FROM lookupData2"))
                Assert.Equal({"Main title, one", "Main ""two"" title"}, Query("SELECT mainTitle FROM theme"))
                Assert.Equal({"P-c10|P-c11|Population title|dd/mm/yyyy", "T-c10|T-c11|Trade title|yyyy-mm-dd"}, Query("SELECT c10, c11, themeTitle, dateFormat FROM themeColNames"))
                Assert.Equal({"GB|1|North", "FR|2|South"}, Query("SELECT * FROM themeLookup"))
                Assert.Equal({"GB|1|Alpha", "FR|2|Beta"}, Query("SELECT * FROM themeLookup2"))
                Assert.Equal({"1|1|First subject", "2|5|Second subject"}, Query("SELECT themeCode, notePriority, noteSubject FROM themeNotes"))

                ' Sorting by name puts the pre-update .bak file, "cnvD…", before the copy of the
                ' v3 file, "cnvS…". The first is stamped with six digits, a dash and four digits;
                ' the second with eight digits, a dot and four digits.
                Dim backups = Directory.GetFiles(backupDir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToList()
                Assert.Equal(2, backups.Count)
                Assert.Matches("^cnvDbPreUpdateBkUp\d{6}-\d{4}\.bak$", backups(0))
                Assert.Matches("^cnvSQLDB\.mxdb\.update\.\d{8}\.\d{4}$", backups(1))
                Using key = Registry.LocalMachine.OpenSubKey(v3Key)
                    Assert.Equal(1, key.GetValue("Database Updated"))
                    Assert.NotNull(key.GetValue("Updated Date"))
                End Using
            End Sub)
    End Sub

    ''' <summary>A failing table, an old database with no rows and one that cannot be opened.</summary>
    <Theory>
    <InlineData("cnvDB.mdb", "Error removing existing data in the main cnvData table.")>
    <InlineData("emptyDB.mdb", Nothing)>
    <InlineData("missing.mdb", "An error occured while converting")>
    Sub FailedConversionPutsTheV3FileBack(ByVal fixture As String, ByVal firstMessage As String)
        UiThread.Run(
            Sub()
                MakeV3Database()
                ' The marker row shows later which file is in place, and dropping cnvData makes
                ' clearing that table fail in the cnvDB.mdb case.
                Execute("INSERT INTO sampleData (countryCode, idCode) VALUES ('XX', 'before'); DROP TABLE cnvData;")
                Dim form = ShowWithOldDb(fixture)
                Dim messages = UiThread.ClickAndReadBoxes(form.buttonStartConversion)

                ' No first message is fixed for the empty database, so only the last message,
                ' about the restore, is checked there.
                If firstMessage IsNot Nothing Then Assert.StartsWith(firstMessage, messages.First())
                Assert.Contains("putting the original v3 data file back...", messages.Last())
                ' Only the marker row remains, so the original file is back in place rather than a
                ' converted one.
                Assert.Equal({"XX|before"}, Query("SELECT countryCode, idCode FROM sampleData"))
                Dim backups = Directory.GetFiles(backupDir)
                ' Only the pre-update .bak file remains in the backup folder.
                Assert.Matches("cnvDbPreUpdateBkUp\d{6}-\d{4}\.bak$", Assert.Single(backups))
                form.Close()
            End Sub)
    End Sub

    <Fact>
    Sub RestoreThatFailsSaysSoAndKeepsTheCurrentDirectory()
        UiThread.Run(
            Sub()
                MakeV3Database()
                Execute("DROP TABLE cnvData;")
                ' This leftover file is there to make the restore fail. The last message must then
                ' report that and name the copy in the backup folder.
                Dim leftover = Path.Combine(dataDir, "oldDB_Renamed.mxdb")
                File.WriteAllText(leftover, "left from an earlier restore")
                ' The starting directory is saved to check that dbMain still restores it when the
                ' restore fails.
                Dim startDir = Environment.CurrentDirectory
                Try
                    Dim form = ShowWithOldDb("cnvDB.mdb")
                    Dim messages = UiThread.ClickAndReadBoxes(form.buttonStartConversion)

                    Assert.StartsWith("The original v3 data file could not be put back", messages.Last())
                    Assert.Contains(Path.Combine(backupDir, "cnvSQLDB.mxdb.update."), messages.Last())
                    Assert.Equal(startDir, Environment.CurrentDirectory)
                    form.Close()
                Finally
                    ' Finally removes the leftover even when an assertion fails, so it cannot make
                    ' a later test's restore fail.
                    File.Delete(leftover)
                End Try
            End Sub)
    End Sub
End Class
