''' <summary>
''' Drives the main window end to end through xUnit facts: each fact builds fresh SQLite databases
''' from the program's schema, starts the window on a settings file naming the main database's
''' folder, clicks its buttons while TestWindow answers the dialogs, then reads the databases and
''' run folder back. The browse facts check paths, file counts and when btnGo becomes enabled. The
''' import facts check how lawyers and files are matched, skipped or renamed, how child and party
''' rows follow their new file IDs, and what the archive and document checkboxes change. ImportDb is
''' filled by MakeDatabases through ByRef or assigned directly.
''' </summary>
Public Class frmMainTests

    Private ImportDb As String

    ''' <summary>
    ''' Flattens each row into its values joined by spaces, so a row of FileID 3 and FileName
    ''' Brown_1 compares as "3 Brown_1" and a boolean shows as True or False.
    ''' </summary>
    Private Function Rows(ByVal dbPath As String, ByVal sql As String) As String()
        Return Query(dbPath, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray
    End Function

    <Fact>
    Public Sub Start_ShowsTheMainDatabaseOfTheSettingsAndItsFileCount()
        Dim MainDb As String = MakeDatabases(ImportDb)
        Using Window As frmMain = StartWindow(MainDb)
            Assert.Equal(MainDb, Find(Of TextBox)(Window, "txtMainDB").Text)
            Assert.Equal("(2) files", Find(Of Label)(Window, "lblCountMain").Text)
            ' Nothing is picked for import yet, so the import button stays off.
            Assert.False(Find(Of Button)(Window, "btnGo").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Browse_ShowsEachPickedDatabaseAndItsCountAndEnablesImport()
        Dim MainDb As String = MakeDatabases(ImportDb)
        ' The other database holds one file, which the main count must show as "(1) files" after
        ' browsing.
        Dim OtherDb As String = MakeDb(Path.Combine(NewFolder(), "dmOne.mdb"), "INSERT INTO tblFiles (FileName) VALUES ('A');")
        Using Window As frmMain = StartWindow(MainDb)
            Click(Window, "btnBrowseMain", OtherDb)
            Assert.Equal(OtherDb, Find(Of TextBox)(Window, "txtMainDB").Text)
            Assert.Equal("(1) files", Find(Of Label)(Window, "lblCountMain").Text)

            Click(Window, "btnBrowseNew", ImportDb)
            Assert.Equal(ImportDb, Find(Of TextBox)(Window, "txtNewDB").Text)
            Assert.Equal("(4) files", Find(Of Label)(Window, "lblCountNew").Text)
            Assert.True(Find(Of Button)(Window, "btnGo").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Browse_CancelledChangesNothingAndADatabaseWithoutFilesCountsNone()
        Dim MainDb As String = MakeDatabases(ImportDb)
        ' The file table is dropped, and the count then reads zero instead of failing.
        Dim NoFilesDb As String = MakeDb(Path.Combine(NewFolder(), "old.mdb"), "DROP TABLE tblFiles;")
        Using Window As frmMain = StartWindow(MainDb)
            ' With no path given the file dialog is cancelled, so the import box stays empty and
            ' btnGo stays off.
            Click(Window, "btnBrowseNew")
            Assert.Equal("", Find(Of TextBox)(Window, "txtNewDB").Text)
            Assert.False(Find(Of Button)(Window, "btnGo").Enabled)

            Click(Window, "btnBrowseNew", NoFilesDb)
            Assert.Equal("(0) files", Find(Of Label)(Window, "lblCountNew").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Import_MatchesLawyersSkipsPresentFilesRenamesTakenNamesAndRelinks()
        Dim MainDb As String = MakeDatabases(ImportDb)
        Using Window As frmMain = StartWindow(MainDb)
            Click(Window, "btnBrowseNew", ImportDb)
            ' Of the four import files, Smith shares court file C1 with a main file and is the one
            ' skipped; Brown, Green and the second Green are added.
            Assert.Equal({"3 client files imported" & vbNewLine & "1 files skipped (because they already existed - docs may have been imported)"}, Click(Window, "btnGo"))
        End Using

        Assert.Equal({"1 No", "2 John", "3 Jane"}, Rows(MainDb, "SELECT LawyerID, FirstName FROM tblLawyers"))
        ' Brown and the second Green take free names with a numeric suffix because their names
        ' already exist in the main database.
        Assert.Equal({"1 Smith", "2 Brown", "3 Brown_1", "4 Green", "5 Green_1"}, Rows(MainDb, "SELECT FileID, FileName FROM tblFiles"))
        ' Jane Roe was import lawyer 2 and became 3; John Doe, import lawyer 3, is main lawyer 2.
        Assert.Equal({"Brown child 3 3"}, Rows(MainDb, "SELECT FullLegalName, FileID, LawyerID FROM tblChildren"))
        ' Green was import file 2 and became main file 4; its lawyers 3 and 1 map to main lawyers
        ' 2 and 1. Smith's child and party are left out with Smith.
        Assert.Equal({"Green party 4 2 True", "Green other 4 1 False"}, Rows(MainDb, "SELECT FullLegalName, FileID, LawyerID, IsApplicant FROM tblParties"))

        ' Each run writes a single folder under the config home, holding the logs, the copied
        ' import database and a backup of the main one.
        Dim RunFolder As String = Directory.GetDirectories(Path.Combine(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), "CalveRa", "Data")).Single
        Assert.Equal({"DataTransfer.log", "FileCopy.log", "MainBackup.mdb", "New.mdb"}, Directory.GetFiles(RunFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' The backup still counts the 2 files from before the import, so it is taken before any
        ' row is added.
        Assert.Equal({"2"}, Rows(Path.Combine(RunFolder, "MainBackup.mdb"), "SELECT COUNT(*) FROM tblFiles"))
        Assert.Contains("Brown_1 added (3)", File.ReadAllText(Path.Combine(RunFolder, "DataTransfer.log")))
    End Sub

    <Fact>
    Public Sub Import_AFileThatFailsIsReportedAndSkippedAndTheRunGoesOn()
        ImportDb = MakeDb(Path.Combine(NewFolder(), "import.mdb"), "INSERT INTO tblFiles (FileName, Archived) VALUES ('Bad', 0), ('Good', 0);" &
            "INSERT INTO tblChildren (FileID, FullLegalName) VALUES (1, 'Bad child'), (2, 'Good child'); INSERT INTO tblParties (FileID, FullLegalName) VALUES (1, 'Bad party');")
        ' The trigger aborts only the insert of Bad, which makes that one file fail while Good
        ' goes on.
        Dim MainDb As String = MakeDb(Path.Combine(NewFolder(), "dmOne.mdb"), "CREATE TRIGGER Refuse BEFORE INSERT ON tblFiles WHEN NEW.FileName = 'Bad' BEGIN SELECT RAISE(ABORT, 'refused'); END;")
        Using Window As frmMain = StartWindow(MainDb)
            Click(Window, "btnBrowseNew", ImportDb)
            Dim Messages As List(Of String) = Click(Window, "btnGo")
            Assert.StartsWith("There was an error importing the file: 'Bad'.", Messages(0))
            Assert.Equal("1 client files imported", Messages(1))
        End Using
        Assert.Equal({"Good"}, Rows(MainDb, "SELECT FileName FROM tblFiles"))
        ' Good took main ID 1, the ID that Bad had in the import.
        Assert.Equal({"Good child 1"}, Rows(MainDb, "SELECT FullLegalName, FileID FROM tblChildren"))
        ' Bad's party and child are dropped with it, and only Good's child remains.
        Assert.Empty(Rows(MainDb, "SELECT * FROM tblParties"))
    End Sub

    <Fact>
    Public Sub Import_LeavesArchivedFilesOutOnlyWhileTheBoxIsChecked()
        ImportDb = MakeDb(Path.Combine(NewFolder(), "import.mdb"),
            "INSERT INTO tblFiles (FileID, FileName, Archived) VALUES (1, 'Old', 1), (2, 'New', 0);" &
            "INSERT INTO tblChildren (FileID, LawyerID, FullLegalName) VALUES (1, 1, 'Old child'), (2, 1, 'New child');" &
            "INSERT INTO tblParties (FileID, LawyerID, FullLegalName) VALUES (1, 1, 'Old party');")
        Dim MainDb As String = MakeDb(Path.Combine(NewFolder(), "dmOne.mdb"), "")
        Using Window As frmMain = StartWindow(MainDb)
            Click(Window, "btnBrowseNew", ImportDb)
            ' The archived box starts checked, so only New and its child come in and Old's party
            ' is left out.
            Click(Window, "btnGo")
            Assert.Equal({"1 New"}, Rows(MainDb, "SELECT FileID, FileName FROM tblFiles"))
            Assert.Equal({"New child 1"}, Rows(MainDb, "SELECT FullLegalName, FileID FROM tblChildren"))
            Assert.Empty(Rows(MainDb, "SELECT * FROM tblParties"))

            Find(Of CheckBox)(Window, "cbSkipArchived").Checked = False
            Click(Window, "btnGo")
            ' With the box cleared, Old comes in as 2 and New is added again as New_1, since its
            ' name is now taken and it has no file number to match on.
            Assert.Equal({"1 New", "2 Old", "3 New_1"}, Rows(MainDb, "SELECT FileID, FileName FROM tblFiles"))
            Assert.Equal({"Old party 2"}, Rows(MainDb, "SELECT FullLegalName, FileID FROM tblParties"))
            ' Contains is used because New child now appears twice, once for each run.
            Assert.Contains("Old child 2", Rows(MainDb, "SELECT FullLegalName, FileID FROM tblChildren"))
        End Using
    End Sub

    <Fact>
    Public Sub Import_CopiesEachFilesDocumentsToTheNameInsertedOnlyWhileTheBoxIsChecked()
        Dim MainDb As String = MakeDatabases(ImportDb)
        ' Documents are read from folders beside the import database, named by file, and written
        ' beside the main database.
        Dim Source As String = Path.GetDirectoryName(ImportDb)
        Dim Target As String = Path.GetDirectoryName(MainDb)
        Directory.CreateDirectory(Path.Combine(Source, "Brown", "Letters"))
        Directory.CreateDirectory(Path.Combine(Source, "Smith"))
        Directory.CreateDirectory(Path.Combine(Target, "Smith"))
        File.WriteAllText(Path.Combine(Source, "Brown", "Letters", "l.txt"), "letter")
        For Each Doc As String In {"same.txt", "other.txt"}
            File.WriteAllText(Path.Combine(Source, "Smith", Doc), "import")
            File.WriteAllText(Path.Combine(Target, "Smith", Doc), "main")
        Next
        ' same.txt keeps the main copy because name and write time match, even though the contents
        ' differ; other.txt has a different time, so the import copy is kept beside it as
        ' other_1.txt.
        File.SetLastWriteTime(Path.Combine(Source, "Smith", "same.txt"), #1/1/2021#)
        File.SetLastWriteTime(Path.Combine(Target, "Smith", "same.txt"), #1/1/2021#)
        File.SetLastWriteTime(Path.Combine(Target, "Smith", "other.txt"), #1/1/2020#)

        Using Window As frmMain = StartWindow(MainDb)
            Click(Window, "btnBrowseNew", ImportDb)
            Click(Window, "btnGo")
            ' Brown's documents go to the name it was inserted as, Brown_1, with subfolders kept,
            ' while Smith's go into Smith even though its row was skipped.
            Assert.Equal("letter", File.ReadAllText(Path.Combine(Target, "Brown_1", "Letters", "l.txt")))
            Assert.Equal("main", File.ReadAllText(Path.Combine(Target, "Smith", "same.txt")))
            Assert.Equal("import", File.ReadAllText(Path.Combine(Target, "Smith", "other_1.txt")))
            Assert.Equal(3, Directory.GetFiles(Path.Combine(Target, "Smith")).Length)

            Find(Of CheckBox)(Window, "cbCopyDocs").Checked = False
            Click(Window, "btnGo")
            ' A second run would insert Brown as Brown_2, but with copying off no folder is made
            ' for it.
            Assert.False(Directory.Exists(Path.Combine(Target, "Brown_2")))
        End Using
    End Sub

End Class
