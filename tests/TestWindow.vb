' The window and its dialogs need one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Databases made from the program's schema, the window started on a settings file, and a
''' timer that answers the window's modal dialogs as a user would.
''' </summary>
Module TestWindow

    Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "dmOneTest", Guid.NewGuid.ToString)
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Function Query(ByVal dbPath As String, ByVal sql As String) As DataTable
        Dim Table As New DataTable
        Using Connection As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & dbPath),
              Adapter As New Mono.Data.Sqlite.SqliteDataAdapter(sql, Connection)
            Adapter.Fill(Table)
        End Using
        Return Table
    End Function

    Function MakeDb(ByVal dbPath As String, ByVal sql As String) As String
        Using Connection As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & dbPath),
              Command As New Mono.Data.Sqlite.SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dmOne.sql")) & sql, Connection)
            Connection.Open()
            Command.ExecuteNonQuery()
        End Using
        Return dbPath
    End Function

    ''' <summary>
    ''' Main: lawyers 1 and John Doe (2); files Smith (court file C1) and Brown. Import: lawyer 1,
    ''' Jane Roe (2, new) and John Doe (3, same phone); Brown under another number, Green, Smith
    ''' again (C1) under the ID that Brown gets, and a second Green; children and parties.
    ''' </summary>
    Function MakeDatabases(ByRef importDb As String) As String
        importDb = MakeDb(Path.Combine(NewFolder(), "import.mdb"),
            "INSERT INTO tblLawyers (LawyerID, FirstName, LastName, Phone, Firm) VALUES (1, 'No', 'Lawyer', '', ''), (2, 'Jane', 'Roe', '777', 'Roe LLP'), (3, 'John', 'Doe', '555', 'Other');" &
            "INSERT INTO tblFiles (FileID, FileName, CourtFileNumber, OurFileNumber, Archived) VALUES (1, 'Brown', '', 'O2', 0), (2, 'Green', '', '', 0), (3, 'Smith', 'C1', '', 0), (4, 'Green', '', '', 0);" &
            "INSERT INTO tblChildren (FileID, LawyerID, FullLegalName) VALUES (3, 2, 'Smith child'), (1, 2, 'Brown child');" &
            "INSERT INTO tblParties (FileID, LawyerID, FullLegalName, IsApplicant) VALUES (3, 3, 'Smith party', 1), (2, 3, 'Green party', 1), (2, 1, 'Green other', 0);")
        Return MakeDb(Path.Combine(NewFolder(), "dmOne.mdb"),
            "INSERT INTO tblLawyers (LawyerID, FirstName, LastName, Phone, Firm) VALUES (1, 'No', 'Lawyer', '', ''), (2, 'John', 'Doe', '555', 'Doe LLP');" &
            "INSERT INTO tblFiles (FileID, FileName, CourtFileNumber, OurFileNumber) VALUES (1, 'Smith', 'C1', ''), (2, 'Brown', '', 'O1');")
    End Function

    ''' <summary>
    ''' Writes the settings file that names the main database's folder, points PUBLIC at it and
    ''' shows the window, which runs its Load. Each run's folder goes under a new ApplicationData.
    ''' </summary>
    Function StartWindow(ByVal mainDb As String) As frmMain
        Dim Folder As String = Path.GetDirectoryName(mainDb)
        File.WriteAllText(Path.Combine(Folder, "CalveRa.ini"), "[Common]" & vbCrLf & "DBPath=" & Folder & vbCrLf)
        Environment.SetEnvironmentVariable("PUBLIC", Folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        Dim Window As New frmMain
        Window.Show()
        Return Window
    End Function

    Function Find(Of T As Control)(ByVal parent As Control, ByVal text As String) As T
        Return parent.Controls.OfType(Of T).First(Function(c) c.Text = text OrElse c.Name = text)
    End Function

    ''' <summary>
    ''' Clicks the button and answers each dialog it opens: a file dialog gets filePath typed in and
    ''' Open clicked, or Cancel when filePath is ""; a message box is read and closed. Returns the
    ''' messages.
    ''' </summary>
    Function Click(ByVal window As frmMain, ByVal button As String, Optional ByVal filePath As String = "") As List(Of String)
        Dim Messages As New List(Of String)
        Dim Answered As New HashSet(Of Form)
        Dim Answer As New Timer With {.Interval = 100}
        AddHandler Answer.Tick,
            Sub()
                For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
                    If Dialog Is window OrElse Not Answered.Add(Dialog) Then Continue For
                    If Dialog.GetType.Name = "MessageBoxForm" Then
                        Messages.Add(Dialog.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Dialog))
                        Dialog.Close()
                    ElseIf filePath = "" Then
                        Find(Of Button)(Dialog, "Cancel").PerformClick()
                    Else
                        Dialog.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
                        Find(Of Button)(Dialog, "Open").PerformClick()
                    End If
                Next
            End Sub
        ' Each import makes a folder named to the second, so it waits for the next second.
        If button = "btnGo" Then Threading.Thread.Sleep(1001 - Now.Millisecond)
        Answer.Start()
        Try
            Find(Of Button)(window, button).PerformClick()
        Finally
            Answer.Dispose()
        End Try
        Return Messages
    End Function

End Module
