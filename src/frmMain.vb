' A maintenance form that merges a second Access database into the main one through Jet OLE DB.
' CombineData copies both databases into a timestamped folder and opens two logs there, then reads
' the copy of the new database into ImportDs and the main database's lawyers and files into
' MainDs. It inserts lawyers first, then files, because each stage rewrites the LawyerID or FileID
' on the staged children and parties. Children and parties are inserted last, with the main
' database's IDs. The logs are opened in CombineData, written through lg and CopyLog, and closed
' both at its end and in btnGo_Click's Finally block.
Imports System.Data.OleDb
Imports System.IO
Public Class frmMain

    ''' <summary>
    ''' Timestamped working folder for the current run, set by CombineData.
    ''' </summary>
    Private myPath As String
    ''' <summary>
    ''' Path of the copy of the main database that CombineData takes before it makes any insert.
    ''' </summary>
    Private MainDbBackup As String
    ''' <summary>
    ''' Path of the copy of the database being imported; all import reads come from this copy, not
    ''' from the file the user picked.
    ''' </summary>
    Private NewDb As String
    Private LogFile As String
    ''' <summary>
    ''' The log streams and writers stay Nothing until CombineData opens them, so lg and CopyLog
    ''' only work during a run.
    ''' </summary>
    Private strLogFile As FileStream
    Private wriLogFile As StreamWriter
    Private FileCopyLog As String
    Private strFileCopy As FileStream
    Private wriFileCopy As StreamWriter
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Go stays disabled until btnBrowseNew_Click picks a database to import, so a run always
        ' has both paths.
        lblCountNew.Text = ""
        btnGo.Enabled = False
        pBar.Visible = False
        lblProgress.Text = ""


        ' An empty DBPath setting leaves the main-database box empty for the user to browse.
        Dim MainDb As String = IniSetting("Common", "DBPath")
        If MainDb <> "" Then
            MainDb = System.IO.Path.Combine(MainDb, "dmOne.mdb")
            txtMainDB.Text = MainDb
            Dim FileCount As Integer = DbRecordCount(MainDb)
            lblCountMain.Text = "(" & FileCount & ") files"

        End If

    End Sub


    Public Function GetString(ByVal myrow As DataRow, ByVal FieldName As String) As String
        Dim FieldValue As String = ""
        Try
            ' A missing column or a DBNull value throws on conversion to String, so either case
            ' returns "".
            FieldValue = myrow(FieldName)
        Catch ex As Exception

        End Try

        Return FieldValue
    End Function

    Public Function GetSqlString(ByVal myrow As DataRow, ByVal FieldName As String) As String
        Dim FieldValue As String = GetString(myrow, FieldName)
        ' Doubles single quotes so the value can sit inside a quoted DataTable.Select literal,
        ' e.g. O'Brien becomes O''Brien.
        FieldValue = Replace(FieldValue, "'", "''")
        Return FieldValue
    End Function


    Sub lg(ByVal LogInfo As String)
        ' Throws if called before CombineData has created wriLogFile.
        wriLogFile.WriteLine(LogInfo)

    End Sub

    Sub CopyLog(ByVal LogInfo As String)
        wriFileCopy.WriteLine(LogInfo)
    End Sub

    ''' <summary>
    ''' Used as a divisor for progress step sizes, so an empty table divides by 1 instead of 0, e.g.
    ''' 10 / NotZero(0) = 10.
    ''' </summary>
    Function NotZero(ByVal myCount As Integer) As Integer
        If myCount = 0 Then
            Return 1
        Else
            Return myCount
        End If

    End Function

    ''' <summary>
    ''' Runs on the UI thread and drives the progress bar through fixed bands: five setup steps to
    ''' 5, lawyers capped at 15, files at 90, children at 95, parties at 100.
    ''' </summary>
    Sub CombineData()

        Dim FilesImported As Integer = 0
        Dim FilesSkipped As Integer = 0

        lblProgress.Visible = True

        ' The folder name is the current time down to the second; the copies and log files below
        ' must not already exist in it.
        Dim myDirFormat As String = Now.ToString("yyyy_M_d_h_m_s")
        myPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CalveRa\Data\" & myDirFormat)
        If Not Directory.Exists(myPath) Then
            Directory.CreateDirectory(myPath)
        End If

        MainDbBackup = System.IO.Path.Combine(myPath, "MainBackup.mdb")
        NewDb = System.IO.Path.Combine(myPath, "New.mdb")
        LogFile = System.IO.Path.Combine(myPath, "DataTransfer.log")
        FileCopyLog = System.IO.Path.Combine(myPath, "FileCopy.log")

        ' File.Copy without overwrite and FileMode.CreateNew below both throw if the target
        ' exists, so a run never reuses an earlier run's folder contents.
        File.Copy(txtMainDB.Text, MainDbBackup)
        File.Copy(txtNewDB.Text, NewDb)

        strLogFile = New FileStream(LogFile, FileMode.CreateNew, FileAccess.Write)
        strFileCopy = New FileStream(FileCopyLog, FileMode.CreateNew, FileAccess.Write)

        wriLogFile = New StreamWriter(strLogFile)
        wriFileCopy = New StreamWriter(strFileCopy)


        pBar.Visible = True
        pBar.Step = 1
        lblProgress.Text = "initializing..."

        ' Inserts go into the main database at its original path; the backup copy is left
        ' untouched.
        Dim myConnectionStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & txtMainDB.Text
        Dim myConnection As New OleDbConnection(myConnectionStr)
        Dim OleDbCmd As New OleDbCommand
        OleDbCmd.Connection = myConnection
        Dim OleDbDa As New OleDbDataAdapter(OleDbCmd)

        pBar.PerformStep()

        ' The import connection points at the copy in the working folder, so the file the user
        ' picked is only read through that copy.
        Dim myConnectionStr2 As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & NewDb
        Dim myConnection2 As New OleDbConnection(myConnectionStr2)
        Dim OleDbCmd2 As New OleDbCommand
        OleDbCmd2.Connection = myConnection2
        Dim OleDbDa2 As New OleDbDataAdapter(OleDbCmd2)
        pBar.PerformStep()

        Dim MainDs As New DataSet
        Dim ImportDs As New DataSet

        lg("opening new db")
        myConnection2.Open()

        OleDbCmd2.CommandText = "SELECT * FROM tblLawyers"
        OleDbDa2.Fill(ImportDs, "tblLawyers")

        ' With Skip Archived checked, parties and children are loaded only when their file's
        ' Archived flag is False, so they stay in step with the filtered tblFiles.
        If Not cbSkipArchived.Checked Then
            OleDbCmd2.CommandText = "SELECT * FROM tblParties"
            OleDbDa2.Fill(ImportDs, "tblParties")

            OleDbCmd2.CommandText = "SELECT * FROM tblChildren"
            OleDbDa2.Fill(ImportDs, "tblChildren")

            OleDbCmd2.CommandText = "SELECT * FROM tblFiles"
            OleDbDa2.Fill(ImportDs, "tblFiles")
        Else
            OleDbCmd2.CommandText = "SELECT * FROM tblParties WHERE (SELECT Archived FROM tblFiles WHERE tblParties.FileID = tblFiles.FileID)=False"
            OleDbDa2.Fill(ImportDs, "tblParties")

            OleDbCmd2.CommandText = "SELECT * FROM tblChildren WHERE (SELECT Archived FROM tblFiles WHERE tblChildren.FileID = tblFiles.FileID)=False"
            OleDbDa2.Fill(ImportDs, "tblChildren")

            OleDbCmd2.CommandText = "SELECT * FROM tblFiles WHERE Archived=False"
            OleDbDa2.Fill(ImportDs, "tblFiles")
        End If
        myConnection2.Close()

        pBar.PerformStep()

        lg("opening main db")

        myConnection.Open()

        OleDbCmd.CommandText = "SELECT * FROM tblLawyers"
        ' Only lawyers and files are loaded from the main database, because they are the only
        ' tables checked for duplicates.
        OleDbDa.Fill(MainDs, "tblLawyers")

        OleDbCmd.CommandText = "SELECT * FROM tblFiles"
        OleDbDa.Fill(MainDs, "tblFiles")


        pBar.PerformStep()


        ' Conversion flags mark rows whose LawyerID or FileID already holds a main-database ID, so
        ' a later import ID equal to that number does not remap the row again.
        Dim cl_LawyerConverted As System.Data.DataColumn = New System.Data.DataColumn("LawyerConverted")
        With cl_LawyerConverted
            .DataType = System.Type.GetType("System.Boolean")
            .DefaultValue = False
        End With

        ImportDs.Tables("tblParties").Columns.Add(cl_LawyerConverted)

        Dim cl_FileConverted As System.Data.DataColumn = New System.Data.DataColumn("FileConverted")
        With cl_FileConverted
            .DataType = System.Type.GetType("System.Boolean")
            .DefaultValue = False
        End With

        ImportDs.Tables("tblParties").Columns.Add(cl_FileConverted)

        Dim clc_LawyerConverted As System.Data.DataColumn = New System.Data.DataColumn("LawyerConverted")
        With clc_LawyerConverted
            .DataType = System.Type.GetType("System.Boolean")
            .DefaultValue = False
        End With

        ImportDs.Tables("tblChildren").Columns.Add(clc_LawyerConverted)

        Dim clc_FileConverted As System.Data.DataColumn = New System.Data.DataColumn("FileConverted")
        With clc_FileConverted
            .DataType = System.Type.GetType("System.Boolean")
            .DefaultValue = False
        End With

        ImportDs.Tables("tblChildren").Columns.Add(clc_FileConverted)

        ' Commits the staged rows as Unchanged, so later Delete calls only mark rows and the next
        ' AcceptChanges removes them.
        ImportDs.AcceptChanges()

        pBar.PerformStep()

        'copy data from importds

        lg(vbNewLine & "LAWYERS")
        lblProgress.Text = "importing lawyers..."
        ' Step is an Integer, so the quotient is rounded, e.g. 4 lawyers give 10 / 4 = 2.5, which
        ' rounds to 2; more than 20 lawyers round to 0 and add no progress.
        pBar.Step = 10 / NotZero(ImportDs.Tables("tblLawyers").Rows.Count)

        For Each iLawyerRow As DataRow In ImportDs.Tables("tblLawyers").Rows
            Dim iLawyerID As Integer = iLawyerRow("LawyerID")
            Dim MainLawyerID As Integer
            ' Lawyer rows with LawyerID of 1 or less are neither matched nor inserted, and their
            ' children and parties keep that LawyerID unchanged.
            If iLawyerID > 1 Then
                ' A lawyer counts as already present when first and last name match and either
                ' phone or firm matches; the first such main row supplies the ID.
                Dim findrow As String = "FirstName='" & GetSqlString(iLawyerRow, "FirstName") & "' AND LastName='" & GetSqlString(iLawyerRow, "LastName") & "' AND (Phone='" & GetSqlString(iLawyerRow, "Phone") & "' OR Firm='" & GetSqlString(iLawyerRow, "Firm") & "')"
                Dim MainLawyerRow() As DataRow = MainDs.Tables("tblLawyers").Select(findrow)
                If MainLawyerRow.Length > 0 Then
                    Dim myLawyerRow As DataRow = MainLawyerRow(0)
                    MainLawyerID = GetString(myLawyerRow, "LawyerID")
                    lg(iLawyerRow("FirstName") & " " & iLawyerRow("LastName") & " - already exists")

                Else
                    ' OleDb parameters bind by position, not by name, so the AddWithValue order
                    ' must follow the column order in the INSERT text.
                    With OleDbCmd.Parameters
                        .Clear()

                        .AddWithValue("@Title", iLawyerRow("Title"))
                        .AddWithValue("@FirstName", iLawyerRow("FirstName"))
                        .AddWithValue("@LastName", iLawyerRow("LastName"))
                        .AddWithValue("@Firm", iLawyerRow("Firm"))
                        .AddWithValue("@AddressLine1", iLawyerRow("AddressLine1"))
                        .AddWithValue("@AddressLine2", iLawyerRow("AddressLine2"))
                        .AddWithValue("@City", iLawyerRow("City"))
                        .AddWithValue("@Province", iLawyerRow("Province"))
                        .AddWithValue("@PostalCode", iLawyerRow("PostalCode"))
                        .AddWithValue("@Phone", iLawyerRow("Phone"))
                        .AddWithValue("@Fax", iLawyerRow("Fax"))
                        .AddWithValue("@EmailAddress", iLawyerRow("EmailAddress"))
                        .AddWithValue("@SwearingCity", iLawyerRow("SwearingCity"))
                        .AddWithValue("@SwearingProvince", iLawyerRow("SwearingProvince"))
                        .AddWithValue("@LSUCNumber", iLawyerRow("LSUCNumber"))
                        .AddWithValue("@FirmLawyer", iLawyerRow("FirmLawyer"))


                    End With

                    With OleDbCmd

                        .CommandText = "INSERT INTO tblLawyers (Title, FirstName, LastName, Firm, AddressLine1, AddressLine2, City, Province, PostalCode, Phone, Fax, EmailAddress, SwearingCity, Swearingprovince, LSUCNumber, FirmLawyer) "
                        .CommandText &= "VALUES (@Title, @FirstName, @LastName, @Firm, @AddressLine1, @AddressLine2, @City, @Province, @PostalCode, @Phone, @Fax, @EmailAddress, @SwearingCity, @Swearingprovince, @LSUCNumber, @FirmLawyer)"
                        .ExecuteNonQuery()
                        ' @@IDENTITY on the same open connection returns the AutoNumber created by
                        ' the INSERT just run.
                        .CommandText = "SELECT @@IDENTITY"
                        MainLawyerID = .ExecuteScalar

                        lg(iLawyerRow("FirstName") & " " & iLawyerRow("LastName") & " - added (" & MainLawyerID & ")")

                    End With

                End If
                ' Example: if import lawyer 3 maps to main lawyer 7, every unconverted child with
                ' LawyerID 3 gets 7 and is flagged, so a later import lawyer 7 leaves it alone.
                For Each LawyerChildrenRow As DataRow In ImportDs.Tables("tblChildren").Select("LawyerID=" & iLawyerID & " AND LawyerConverted=False")
                    LawyerChildrenRow("LawyerID") = MainLawyerID
                    LawyerChildrenRow("LawyerConverted") = True
                Next

                For Each LawyerPartiesRow As DataRow In ImportDs.Tables("tblParties").Select("LawyerID=" & iLawyerID & " AND LawyerConverted=False")
                    LawyerPartiesRow("LawyerID") = MainLawyerID
                    LawyerPartiesRow("LawyerConverted") = True
                Next

                ' Commits the remapped IDs so they count as original values for the later Select
                ' and Delete calls.
                ImportDs.AcceptChanges()

                pBar.PerformStep()
                If pBar.Value > 15 Then
                    pBar.Value = 15
                End If

            End If


        Next

        'import files
        lg(vbNewLine & "FILES")
        lblProgress.Text = "importing files..."
        lblProgress.Refresh()
        ' Files get the largest share of the bar; e.g. 200 files give 65 / 200 = 0.325, which
        ' rounds to 0, so the check below forces a step of 1.
        pBar.Step = 65 / NotZero(ImportDs.Tables("tblFiles").Rows.Count)

        If pBar.Step = 0 Then
            pBar.Step = 1
        End If

        For Each iFileRow As DataRow In ImportDs.Tables("tblFiles").Rows
            Dim iFileID As Integer = iFileRow("FileID")
            Dim FileName As String = GetString(iFileRow, "FileName")
            lblProgress.Text = "importing " & FileName & "..."


            Try
                ' A file counts as already present when its name matches and at least one of court
                ' file number, date of marriage or our file number matches and is non-empty.
                Dim findrow As String = "FileName='" & SQLEncode(FileName) & "' AND ("
                findrow &= "(CourtFileNumber='" & SQLEncode(GetString(iFileRow, "CourtFileNumber")) & "' AND CourtFileNumber <> '')"
                findrow &= " OR (DateOfMarriage='" & SQLEncode(GetString(iFileRow, "DateOfMarriage")) & "' AND DateOfMarriage <> '')"
                findrow &= " OR (OurFileNumber='" & SQLEncode(GetString(iFileRow, "OurFileNumber")) & "' AND OurFileNumber <> '')"
                findrow &= ")"
                Dim FileRowCount As Integer = 0
                ' If the filter cannot be evaluated against the column types, the count stays 0
                ' and the file is treated as new.
                Try
                    FileRowCount = MainDs.Tables("tblFiles").Select(findrow).Length
                Catch ex As Exception

                End Try

                If FileRowCount > 0 Then

                    'file already exists - don't import it
                    FilesSkipped += 1
                    'delete file data from importds
                    With ImportDs.Tables("tblChildren")
                        ' Rows already marked Deleted throw when their fields are read, so they
                        ' are skipped; rows already converted carry a main FileID that may equal
                        ' this import FileID and must be kept.
                        For iCount As Integer = .Rows.Count - 1 To 0 Step -1
                            If .Rows(iCount).RowState <> DataRowState.Deleted Then
                                If .Rows(iCount)("FileID") = iFileID AndAlso Not .Rows(iCount)("FileConverted") Then
                                    .Rows(iCount).Delete()
                                End If
                            End If
                        Next
                    End With
                    With ImportDs.Tables("tblParties")
                        For iCount As Integer = .Rows.Count - 1 To 0 Step -1
                            If .Rows(iCount).RowState <> DataRowState.Deleted Then
                                If .Rows(iCount)("FileID") = iFileID AndAlso Not .Rows(iCount)("FileConverted") Then
                                    .Rows(iCount).Delete()
                                End If
                            End If
                        Next
                    End With


                    ImportDs.AcceptChanges()

                    lg(FileName & " already exists - copying documents")

                    ' With only one argument, documents go into the main-side folder with the same
                    ' name as the existing file.
                    CopyDocs(FileName)


                Else
                    Dim iCount As Integer = 0
                    ' The name gets a numeric suffix until it is unused in MainDs, e.g. Smith,
                    ' then Smith_1, then Smith_2.
                    While MainDs.Tables("tblFiles").Select("FileName='" & SQLEncode(FileName) & "'").Length > 0
                        iCount += 1
                        FileName = GetString(iFileRow, "FileName") & "_" & iCount
                    End While

                    'add file
                    With OleDbCmd.Parameters
                        .Clear()

                        ' Every imported file is inserted with PPURegistered set to False,
                        ' whatever the source row holds.
                        .AddWithValue("@PPURegistered", False)

                        .AddWithValue("@RevisionNumber", iFileRow("RevisionNumber"))
                        .AddWithValue("@FileName", FileName)
                        .AddWithValue("@Archived", iFileRow("Archived"))
                        .AddWithValue("@CourtID", iFileRow("CourtID"))
                        .AddWithValue("@CourtAddress", iFileRow("CourtAddress"))
                        .AddWithValue("@RegistryName", iFileRow("RegistryName"))
                        .AddWithValue("@CourtFileNumber", iFileRow("CourtFileNumber"))
                        .AddWithValue("@OurFileNumber", iFileRow("OurFileNumber"))
                        .AddWithValue("@LastUsed", iFileRow("LastUsed"))
                        .AddWithValue("@OtherLawyer", iFileRow("OtherLawyer"))
                        .AddWithValue("@InitialFilingDate", iFileRow("InitialFilingDate"))
                        .AddWithValue("@DaysFromInitialFiling", iFileRow("DaysFromInitialFiling"))
                        .AddWithValue("@FinStatFromDate", iFileRow("FinStatFromDate"))
                        .AddWithValue("@FinStatToDate", iFileRow("FinStatToDate"))
                        .AddWithValue("@DateOfMarriage", iFileRow("DateOfMarriage"))
                        .AddWithValue("@DateOfSeparation", iFileRow("DateOfSeparation"))
                        .AddWithValue("@PlaceOfMarriage", iFileRow("PlaceOfMarriage"))
                        .AddWithValue("@DateStartedLivingTogether", iFileRow("DateStartedLivingTogether"))
                        .AddWithValue("@NeverLivedTogether", iFileRow("NeverLivedTogether"))
                        .AddWithValue("@StillLivingTogether", iFileRow("StillLivingTogether"))
                        .AddWithValue("@Notes", iFileRow("Notes"))
                        .AddWithValue("@SelectedChild", iFileRow("SelectedChild"))
                    End With


                    With OleDbCmd
                        .CommandText = "INSERT INTO tblFiles (PPURegistered, RevisionNumber, FileName, Archived, CourtID, CourtAddress, RegistryName, CourtFileNumber, OurFileNumber, LastUsed, OtherLawyer, InitialFilingDate, DaysFromInitialFiling, FinStatFromDate, FinStatToDate, DateOfMarriage, DateOfSeparation, PlaceOfMarriage, DateStartedLivingTogether, NeverLivedTogether, StillLivingTogether, Notes, SelectedChild) "
                        .CommandText &= "VALUES (@PPURegistered, @RevisionNumber, @FileName, @Archived, @CourtID, @CourtAddress, @RegistryName, @CourtFileNumber, @OurFileNumber, @LastUsed, @OtherLawyer, @InitialFilingDate, @DaysFromInitialFiling, @FinStatFromDate, @FinStatToDate, @DateOfMarriage, @DateOfSeparation, @PlaceOfMarriage, @DateStartedLivingTogether, @NeverLivedTogether, @StillLivingTogether, @Notes, @SelectedChild)"
                        .ExecuteNonQuery()
                        .CommandText = "SELECT @@IDENTITY"
                        Dim FileIDNew As Integer = .ExecuteScalar()
                        lg(FileName & " added (" & FileIDNew & ")")
                        FilesImported += 1
                        ' The added file joins MainDs, so a later import file finds its name taken.
                        MainDs.Tables("tblFiles").ImportRow(iFileRow)
                        ' The appended row is the last one in the table, so this gives it the
                        ' final name that the next duplicate check must see.
                        MainDs.Tables("tblFiles").Rows(MainDs.Tables("tblFiles").Rows.Count - 1)("FileName") = FileName
                        'update children and parties w/ new file id

                        For Each FileChildRow As DataRow In ImportDs.Tables("tblChildren").Select("FileID=" & iFileID & " AND FileConverted=False")
                            FileChildRow("FileID") = FileIDNew
                            FileChildRow("FileConverted") = True
                        Next

                        For Each FilePartiesRow As DataRow In ImportDs.Tables("tblParties").Select("FileID=" & iFileID & " AND FileConverted=False")
                            FilePartiesRow("FileID") = FileIDNew
                            FilePartiesRow("FileConverted") = True
                        Next

                        ImportDs.AcceptChanges()

                        ' Documents are read from the folder named after the original file name
                        ' and written under the possibly suffixed name.
                        CopyDocs(GetString(iFileRow, "FileName"), FileName)


                    End With

                End If
                pBar.PerformStep()
                pBar.Refresh()



            Catch ex As Exception
                ' On failure the progress bar does not step for this file, and the file is counted
                ' neither as imported nor as skipped.
                MsgBox("There was an error importing the file: '" & FileName & "'. The import process will continue but this file will be skipped." & vbNewLine & vbNewLine & "Error: " & ex.Message)
                ' Its children and parties still carry its import FileID, so they are skipped too.
                For Each FailedRow As DataRow In ImportDs.Tables("tblChildren").Select("FileID=" & iFileID & " AND FileConverted=False")
                    FailedRow.Delete()
                Next
                For Each FailedRow As DataRow In ImportDs.Tables("tblParties").Select("FileID=" & iFileID & " AND FileConverted=False")
                    FailedRow.Delete()
                Next
            End Try

            ' Keeps rounding in the file step from pushing the bar past the file band.
            If pBar.Value > 90 Then
                pBar.Value = 90

            End If
        Next
        ' Removes the rows marked Deleted for skipped or failed files before the insert loops walk
        ' the tables.
        ImportDs.AcceptChanges()

        'import children

        lblProgress.Text = "importing children..."
        lblProgress.Refresh()
        ' Children share 5 points of the bar, with the same rounding of the step size as above.
        pBar.Step = 5 / NotZero(ImportDs.Tables("tblChildren").Rows.Count)
        For Each ChildRow As DataRow In ImportDs.Tables("tblChildren").Rows
            ' Deleted rows are skipped here as well; after the AcceptChanges above, any rows still
            ' left in the table are inserted with their current IDs.
            If ChildRow.RowState <> DataRowState.Deleted Then
                With OleDbCmd.Parameters
                    .Clear()


                    .AddWithValue("@FileID", ChildRow("FileID"))
                    .AddWithValue("@LawyerID", ChildRow("LawyerID"))
                    .AddWithValue("@FullLegalName", ChildRow("FullLegalName"))
                    .AddWithValue("@DateOfBirth", ChildRow("DateOfBirth"))
                    .AddWithValue("@Sex", ChildRow("Sex"))
                    .AddWithValue("@CityMunicipality", ChildRow("CityMunicipality"))
                    .AddWithValue("@SchoolInfo", ChildRow("SchoolInfo"))
                    .AddWithValue("@ResidesWith", ChildRow("ResidesWith"))

                End With

                With OleDbCmd
                    .CommandText = "INSERT INTO tblChildren (FileID, LawyerID, FullLegalName, DateOfBirth, Sex, CityMunicipality, SchoolInfo, ResidesWith) "
                    .CommandText &= "VALUES (@FileID, @LawyerID, @FullLegalName, @DateOfBirth, @Sex, @CityMunicipality, @SchoolInfo, @ResidesWith)"
                    ' Each child is inserted on its own, with no identity read back, because
                    ' nothing refers to child IDs afterwards.
                    .ExecuteNonQuery()

                End With
            End If

            pBar.PerformStep()

            If pBar.Value > 95 Then
                pBar.Value = 95
            End If
        Next

        lblProgress.Text = "importing parties..."
        ' Parties get the last 5 points, and the cap below stops the bar at 100.
        pBar.Step = 5 / NotZero(ImportDs.Tables("tblParties").Rows.Count)

        For Each PartyRow As DataRow In ImportDs.Tables("tblParties").Rows
            If PartyRow.RowState <> DataRowState.Deleted Then
                With OleDbCmd.Parameters
                    .Clear()


                    .AddWithValue("@FileID", PartyRow("FileID"))
                    .AddWithValue("@LawyerID", PartyRow("LawyerID"))
                    .AddWithValue("@IsApplicant", PartyRow("IsApplicant"))
                    .AddWithValue("@IsPrimary", PartyRow("IsPrimary"))
                    .AddWithValue("@PersonType", PartyRow("PersonType"))
                    .AddWithValue("@FullLegalName", PartyRow("FullLegalName"))
                    .AddWithValue("@AddressLine2", PartyRow("AddressLine2"))
                    .AddWithValue("@AddressLine3", PartyRow("AddressLine3"))
                    .AddWithValue("@AddressLine4", PartyRow("AddressLine4"))
                    .AddWithValue("@AddressLine5", PartyRow("AddressLine5"))
                    .AddWithValue("@AddressLine6", PartyRow("AddressLine6"))
                    .AddWithValue("@AddressLine7", PartyRow("AddressLine7"))
                    .AddWithValue("@AddressLine8", PartyRow("AddressLine8"))
                    .AddWithValue("@CityMunicipality", PartyRow("CityMunicipality"))
                    .AddWithValue("@Province", PartyRow("Province"))
                    .AddWithValue("@DateOfBirth", PartyRow("DateOfBirth"))
                    .AddWithValue("@SIN", PartyRow("SIN"))

                End With
                ' Parameter order must match the column list here too, because binding is
                ' positional.
                With OleDbCmd
                    .CommandText = "INSERT INTO tblParties (FileID, LawyerID, IsApplicant, IsPrimary, PersonType, FullLegalName, AddressLine2, AddressLine3, AddressLine4, AddressLine5, AddressLine6, AddressLine7, AddressLine8, CityMunicipality, Province, DateOfBirth, SIN) "
                    .CommandText &= "VALUES (@FileID, @LawyerID, @IsApplicant, @IsPrimary, @PersonType, @FullLegalName, @AddressLine2, @AddressLine3, @AddressLine4, @AddressLine5, @AddressLine6, @AddressLine7, @AddressLine8, @CityMunicipality, @Province, @DateOfBirth, @SIN)"
                    .ExecuteNonQuery()

                End With
            End If

            pBar.PerformStep()

            If pBar.Value > 100 Then
                pBar.Value = 100
            End If

        Next

        ' The writers are closed here and again in btnGo_Click's Finally block, which also covers
        ' runs that stop early.
        myConnection.Close()
        wriLogFile.Close()
        wriFileCopy.Close()

        pBar.Visible = False
        lblProgress.Text = ""

        Dim resultstring As String
        resultstring = FilesImported & " client files imported"

        ' Example: 7 imported and 2 skipped with Copy Docs checked gives two lines, the second
        ' noting that documents may have come over for the skipped files.
        If FilesSkipped > 0 Then
            If cbCopyDocs.Checked Then
                resultstring &= vbNewLine & FilesSkipped & " files skipped (because they already existed - docs may have been imported)"
            Else
                resultstring &= vbNewLine & FilesSkipped & " files skipped (because they already existed)"

            End If
        End If


        MsgBox(resultstring)
        lblProgress.Visible = False

    End Sub

    ''' <summary>
    ''' Copies a document folder that sits beside the import database into the folder of the same or
    ''' a new name beside the main database, logging each copied path.
    ''' </summary>
    Public Sub CopyDocs(ByVal SourceFolder As String, Optional ByVal DestinationFolder As String = "")

        If Not cbCopyDocs.Checked Then
            Exit Sub
        End If

        ' A missing source folder means the file has no documents, so nothing is created on the
        ' destination side.
        Dim SourcePath As String = Path.Combine(Path.GetDirectoryName(txtNewDB.Text), SourceFolder)
        If Not Directory.Exists(SourcePath) Then
            Exit Sub
        End If

        Dim DestinationPath As String
        If DestinationFolder = "" Then
            DestinationPath = Path.Combine(Path.GetDirectoryName(txtMainDB.Text), SourceFolder)
        Else
            DestinationPath = Path.Combine(Path.GetDirectoryName(txtMainDB.Text), DestinationFolder)
        End If

        If Not Directory.Exists(DestinationPath) Then
            Directory.CreateDirectory(DestinationPath)
        End If

        ' Subfolders are appended to the collection while it is being walked, so the loop also
        ' reaches folders found on later passes and the collection ends up holding the whole tree.
        Dim DirCol As New Collection
        DirCol.Add(SourcePath)
        For Each SourcePath2 As String In DirCol
            For Each fileFolder As String In Directory.GetDirectories(SourcePath2)
                DirCol.Add(fileFolder)
            Next
        Next

        For Each SourcePath2 As String In DirCol
            For Each myFile As String In Directory.GetFiles(SourcePath2)
                Dim myFileName As String = Path.GetFileName(myFile)
                ' Maps a source subfolder to the destination by swapping the root prefix, e.g.
                ' ...\new\Smith\Letters becomes ...\main\Smith_1\Letters.
                Dim SourcePath2a As String = Replace(SourcePath2, SourcePath, DestinationPath)
                Dim DestinationFile As String = Path.Combine(SourcePath2a, myFileName)

                If Not Directory.Exists(SourcePath2a) Then
                    Directory.CreateDirectory(SourcePath2a)

                End If

                Dim skipfile As Boolean = False

                If File.Exists(DestinationFile) Then
                    ' An existing file with the same last-write time is treated as already copied
                    ' and left alone.
                    If File.GetLastWriteTime(myFile) = File.GetLastWriteTime(DestinationFile) Then
                        skipfile = True
                    Else
                        'file might be with same name but different date - loop until we get a name not in use

                        Dim intCount As Integer = 0
                        While File.Exists(DestinationFile) = True
                            intCount += 1
                            ' A clash with a different date gets a numeric suffix before the
                            ' extension, e.g. report.doc becomes report_1.doc, then report_2.doc.
                            DestinationFile = Path.Combine(SourcePath2a, System.IO.Path.GetFileNameWithoutExtension(myFileName) + "_" + intCount.ToString + Path.GetExtension(myFileName))
                        End While

                    End If

                End If

                If Not skipfile Then
                    Try
                        ' A single failed copy is logged and the walk carries on with the next
                        ' file.
                        File.Copy(myFile, DestinationFile)
                        CopyLog(DestinationFile)
                    Catch ex As Exception
                        CopyLog("ERROR copying: " & myFile)
                    End Try
                End If
            Next


        Next
    End Sub

    Private Function SQLEncode(ByVal myValue As String) As String
        ' Escapes literals for DataTable.Select filters in the same way as GetSqlString.
        myValue = Replace(myValue, "'", "''")
        Return myValue
    End Function

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' Go is disabled during a run so CombineData cannot be started twice.
        btnGo.Enabled = False
        Try
            CombineData()
        Finally
            ' A failed run still closes its logs and gives the button back.
            If wriLogFile IsNot Nothing Then wriLogFile.Close()
            If wriFileCopy IsNot Nothing Then wriFileCopy.Close()
            btnGo.Enabled = True
        End Try
    End Sub

    Function DbRecordCount(ByVal dbPath As String) As Integer
        Dim myConnectionStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & dbPath
        Dim myConnection As New OleDbConnection(myConnectionStr)
        ' The file count shown next to each path comes from tblFiles.
        Dim OleDbCmd As New OleDbCommand("SELECT COUNT(*) FROM tblFiles", myConnection)
        ' Open is outside the Try, so a database that cannot be opened throws to the caller; only
        ' a failed count returns 0.
        myConnection.Open()
        Dim FileCount As Integer
        Try
            FileCount = OleDbCmd.ExecuteScalar()
        Catch ex As Exception
            'fails on older db's - return 0
            FileCount = 0
        End Try
        myConnection.Close()

        Return FileCount
    End Function


    ''' <summary>
    ''' Returns "" when the dialog is cancelled, and callers treat "" as keeping the current path.
    ''' </summary>
    Public Function BrowseForDB(Optional ByVal StartFolder As String = "") As String
        With OpenFileDialog1
            .Filter = "CalveRa One Database File|dmOne.mdb|All Access Databases|*.mdb"
            .FileName = ""

            ' An empty start folder falls back to the user's Documents folder.
            If StartFolder = "" Then
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Else
                .InitialDirectory = StartFolder

            End If
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With

    End Function

    ''' <summary>
    ''' Reads %PUBLIC%\CalveRa.ini, falling back to %WinDir%. The section header must match
    ''' exactly, and the key must start the line followed by "=". A missing key returns "", and a
    ''' missing file makes OpenText throw.
    ''' </summary>
    Private Function IniSetting(ByVal Section As String, ByVal FieldName As String) As String

        Dim iniFilePath As String = Environ("PUBLIC")
        If iniFilePath = "" Then
            iniFilePath = Environ("WinDir")
        End If
        iniFilePath &= "\CalveRa.ini"
        Dim CorrectSection As Boolean = False

        Dim sr As StreamReader = File.OpenText(iniFilePath)
        While Not sr.EndOfStream
            Dim aLine As String = sr.ReadLine

            ' Any section header resets the flag, so keys are matched only up to the next header
            ' after the wanted section.
            If aLine.StartsWith("[") Then
                If aLine = "[" & Section & "]" Then
                    CorrectSection = True
                Else
                    CorrectSection = False
                End If
            End If

            If CorrectSection = True Then
                If aLine.StartsWith(FieldName & "=") Then
                    sr.Close()
                    ' Returns the rest of the line as it stands, e.g. DBPath=C:\Data gives
                    ' C:\Data.
                    Return aLine.Substring(FieldName.Length + 1)

                End If
            End If

        End While

        sr.Close()
        sr = Nothing

        Return ""

    End Function

    Private Sub btnBrowseMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseMain.Click
        ' Opens the dialog in the current path, so an existing choice is the starting point.
        Dim NewPath As String = BrowseForDB(txtMainDB.Text)

        If NewPath <> "" Then
            txtMainDB.Text = NewPath

            Dim FileCount As Integer = DbRecordCount(NewPath)
            lblCountMain.Text = "(" & FileCount & ") files"
            ' The count is also stored in Tag as a number.
            lblCountMain.Tag = FileCount
        End If

    End Sub

    Private Sub btnBrowseNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseNew.Click
        Dim NewPath As String = BrowseForDB(txtNewDB.Text)
        If NewPath <> "" Then
            ' Picking an import database is the only place that enables Go.
            btnGo.Enabled = True
            txtNewDB.Text = NewPath

            Dim FileCount As Integer = DbRecordCount(NewPath)
            lblCountNew.Text = "(" & FileCount & ") files"
            lblCountNew.Tag = FileCount
        End If
    End Sub

    Private Sub lblProgress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblProgress.TextChanged
        ' CombineData runs on the UI thread without yielding, so each status text is repainted at
        ' once instead of after the run.
        lblProgress.Refresh()
    End Sub

    ''' <summary>
    ''' End stops the application at once, with no further form events.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub
End Class
