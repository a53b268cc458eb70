Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' Drives the forms as the program joins them, against the SQL Server stand-in started once for the
''' run on a free port, with its database files in a temporary folder.
''' </summary>
Public Class ReportMoverTests

    ''' <summary>
    ''' A new random temporary folder for each run; Server and Source below both use it, so it must
    ''' stay declared above them, because shared fields initialize in textual order.
    ''' </summary>
    Shared ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Starts the server as the class initializes; the "host,port" form is SQL Server's Data Source
    ''' syntax for a port.
    ''' </summary>
    Shared ReadOnly Server As String = StartStandIn()
    ''' <summary>
    ''' Connect's default database name "Source" finds this file as Folder/Source.db. Stock has no
    ''' data or filter rows, Bob's Orders has no sorts, and the doubled quote checks that
    ''' apostrophes survive the copy.
    ''' </summary>
    Shared ReadOnly Source As String = MakeDatabase("Source.db",
        "insert into RefReports values (1, 'Sales'), (2, 'Bob''s Orders'), (3, 'Stock');" &
        "insert into RefReports_Data values (1, 'sales a'), (1, 'sales b'), (2, 'orders');" &
        "insert into RefReports_Filters values ('Sales', 'region'), ('Bob''s Orders', 'bob');" &
        "insert into RefReports_Sorts values ('Sales', 'date'), ('Stock', 'item');")

    Shared Function StartStandIn() As String
        ' Binding port 0 lets the system pick a free port, which is read and then released so the
        ' server can bind it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As String = CType(probe.LocalEndpoint, IPEndPoint).Port.ToString
        probe.Stop()
        ' Main loops forever, so it runs on a background thread that does not keep the test
        ' process alive; "sa" and "secret" are the only login that succeeds.
        Dim worker As New Thread(Sub() SqlServerStandIn.SqlServerStandIn.Main({Folder, "sa", "secret", port}))
        worker.IsBackground = True
        worker.Start()
        Return "127.0.0.1," & port
    End Function

    ''' <summary>Makes a database file from the shipped schema and the given rows.</summary>
    Shared Function MakeDatabase(ByVal name As String, ByVal rows As String) As String
        Dim file As String = Path.Combine(Folder, name)
        Using db As New SqliteConnection("Data Source=" & file)
            db.Open()
            ' The schema script is read from the working directory, and the given rows are
            ' appended so both run as one command text; opening without FailIfMissing creates the
            ' file.
            Call New SqliteCommand(System.IO.File.ReadAllText("RefReports.sql") & rows, db).ExecuteNonQuery()
        End Using
        Return file
    End Function

    ''' <summary>Every row of the four tables, in order, one line a row.</summary>
    Shared Function Dump(ByVal file As String) As String
        Dim lines As New List(Of String)
        ' FailIfMissing makes a dump of a file that does not exist throw rather than create an
        ' empty database.
        Using db As New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
            db.Open()
            For Each table As String In {"RefReports", "RefReports_Data", "RefReports_Filters", "RefReports_Sorts"}
                ' Sorting by the first two columns makes the output independent of insert order,
                ' for example "Other, other" before "Sales, region" among the filters.
                Using reader As SqliteDataReader = New SqliteCommand("select * from " & table & " order by 1, 2", db).ExecuteReader()
                    While reader.Read()
                        lines.Add(table & ": " & reader(0).ToString & ", " & reader(1).ToString)
                    End While
                End Using
            Next
        End Using
        Return String.Join(vbLf, lines)
    End Function

    ''' <summary>
    ''' Runs an action that opens modal windows. A timer on this thread ticks inside their loops and
    ''' closes each, collecting a message box's text or else the window's title, and the message of
    ''' any exception that a handler such as Load lets out.
    ''' </summary>
    Shared Function CloseModals(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks through the message loop that a modal window's ShowDialog
        ' runs, so Tick fires while action is still blocked inside that window.
        Dim timer As New System.Windows.Forms.Timer
        timer.Interval = 100
        AddHandler timer.Tick, Sub()
                                   ' The list is copied first because closing a form changes
                                   ' OpenForms during the loop.
                                   For Each modal As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                                       ' When the window's class has a non-public field
                                       ' msgbox_text, its text is recorded; otherwise the title
                                       ' is, as for a file dialog.
                                       Dim text As FieldInfo = modal.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       seen.Add(If(text Is Nothing, modal.Text, text.GetValue(modal)))
                                       modal.Close()
                                   Next
                               End Sub
        ' Exceptions that a UI event handler lets out reach ThreadException; they are recorded,
        ' and the handler is removed afterwards so later calls do not add to this list.
        Dim failed As ThreadExceptionEventHandler = Sub(sender, e) seen.Add(e.Exception.Message)
        AddHandler Application.ThreadException, failed
        timer.Start()
        ' This returns only after every modal window the action opened has been closed by the
        ' timer.
        action()
        timer.Stop()
        RemoveHandler Application.ThreadException, failed
        Return seen
    End Function

    ''' <summary>Fills in the connection screen and clicks its button; returns the report screen it opens.</summary>
    Shared Function Connect(ByVal password As String, ByRef messages As List(Of String), Optional ByVal database As String = "Source") As frmReportsNmdb
        Dim screen As New frmConnect
        screen.Show()
        screen.txtServer.Text = Server
        screen.txtDBName.Text = database
        screen.txtUserId.Text = "sa"
        screen.txtPassword.Text = password
        ' Messages from the report screen's Load, which runs inside the click, are collected here.
        messages = CloseModals(Sub() screen.btnConnect.PerformClick())
        Assert.False(screen.Visible)
        ' Forms from earlier tests stay open, so the report screen just opened is the last one of
        ' its type.
        Return Application.OpenForms.OfType(Of frmReportsNmdb).Last
    End Function

    Shared Function Connect() As frmReportsNmdb
        Dim messages As List(Of String) = Nothing
        Dim reports As frmReportsNmdb = Connect("secret", messages)
        ' With the right password, Load must show nothing at all.
        Assert.Empty(messages)
        Return reports
    End Function

    <Fact>
    Public Sub InsertForOneRowWritesEachValueByItsType()
        Dim culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Under de-DE the decimal separator is a comma, so the expected "1.5" and the #yyyy-MM-dd
        ' HH:mm:ss# date show that the statement does not follow the current culture.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim table As New DataTable("RefReports")
        table.Columns.Add("On", GetType(Boolean))
        table.Columns.Add("Off", GetType(Boolean))
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Stamp", GetType(Date))
        table.Columns.Add("Note", GetType(String))
        table.Columns.Add("Amount", GetType(Integer))
        table.Columns.Add("Price", GetType(Decimal))
        Dim row As DataRow = table.Rows.Add(True, False, "it's", New Date(2024, 3, 5, 14, 7, 9), DBNull.Value, 42, 1.5D)
        Dim insert As String = New frmReportsNmdb().GetInsertsStmt(table, row)
        ' The culture is restored before asserting, so a failed assertion does not leave de-DE for
        ' other tests.
        Thread.CurrentThread.CurrentCulture = culture
        ' Expected: names in brackets, booleans as 1 and 0, the quote doubled, DBNull as NULL, and
        ' a tab before VALUES.
        Assert.Equal("INSERT INTO [RefReports] ([On], [Off], [Name], [Stamp], [Note], [Amount], [Price]) " & vbTab &
                     " VALUES (1, 0, 'it''s', #2024-03-05 14:07:09#, NULL, 42, 1.5) ", insert)
    End Sub

    <Fact>
    Public Sub ConnectionScreenOpensReportScreenListingEveryReport()
        Dim reports As frmReportsNmdb = Connect()
        ' The order follows the ids 1, 2, 3 in Source.
        Assert.Equal({"Sales", "Bob's Orders", "Stock"}, reports.cmbReportName.Items.Cast(Of String))
        Assert.True(reports.btnProcess.Enabled)
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsLoadErrorAndDisablesProcess()
        Dim messages As List(Of String) = Nothing
        Dim reports As frmReportsNmdb = Connect("wrong", messages)
        ' The server's login error 18456 surfaces only as the program's own generic text.
        Assert.Equal({"Error occured! Please exit and retry. Also please ensure the values entered in the previous screen are correct"}, messages)
        Assert.False(reports.btnProcess.Enabled)
    End Sub

    <Fact>
    Public Sub DestinationChoiceSwitchesTheBoxes()
        Dim reports As frmReportsNmdb = Connect()
        reports.dbMDB.Checked = True
        Assert.Equal({True, True, False}, {reports.txtmdbname.Enabled, reports.btnBrowse.Enabled, reports.txtDB.Enabled})
        reports.dbSQL.Checked = True
        Assert.Equal({False, False, True}, {reports.txtmdbname.Enabled, reports.btnBrowse.Enabled, reports.txtDB.Enabled})
    End Sub

    <Fact>
    Public Sub ResetClearsReportAndMdbPath()
        Dim reports As frmReportsNmdb = Connect()
        reports.cmbReportName.SelectedItem = "Stock"
        reports.txtmdbname.Text = "/tmp/x.mdb"
        reports.btnReset.PerformClick()
        Assert.Equal("Select Report", reports.cmbReportName.Text)
        Assert.Equal("", reports.txtmdbname.Text)
    End Sub

    <Fact>
    Public Sub BrowseOpensFileDialogAndCancelKeepsPath()
        Dim reports As frmReportsNmdb = Connect()
        reports.dbMDB.Checked = True
        reports.txtmdbname.Text = "kept.mdb"
        ' Exactly one window, the file dialog, opens; closing it counts as cancel, so the path is
        ' kept.
        Assert.Single(CloseModals(Sub() reports.btnBrowse.PerformClick()))
        Assert.Equal("kept.mdb", reports.txtmdbname.Text)
    End Sub

    <Fact>
    Public Sub ProcessCopiesReportIntoSqlDatabase()
        ' The target already holds Sales under id 1 with old rows, plus an unrelated report Other
        ' under id 9.
        Dim target As String = MakeDatabase("Target.db",
            "insert into RefReports values (1, 'Sales'), (9, 'Other');" &
            "insert into RefReports_Data values (1, 'old'), (9, 'other');" &
            "insert into RefReports_Filters values ('Sales', 'old'), ('Other', 'other');" &
            "insert into RefReports_Sorts values ('Sales', 'old'), ('Other', 'other');")
        Dim reports As frmReportsNmdb = Connect()
        reports.cmbReportName.SelectedItem = "Sales"
        reports.txtDB.Text = "Target"
        Assert.Equal({"Data Transferred Successfully"}, CloseModals(Sub() reports.btnProcess.PerformClick()))
        ' Sales's old data, filter and sort rows are replaced by Source's, Sales keeps a single
        ' RefReports row, and Other's rows are untouched.
        Assert.Equal(String.Join(vbLf, {
            "RefReports: 1, Sales", "RefReports: 9, Other",
            "RefReports_Data: 1, sales a", "RefReports_Data: 1, sales b", "RefReports_Data: 9, other",
            "RefReports_Filters: Other, other", "RefReports_Filters: Sales, region",
            "RefReports_Sorts: Other, other", "RefReports_Sorts: Sales, date"}), Dump(target))
    End Sub

    <Fact>
    Public Sub ProcessWhenSourceQueryFailsShowsErrorAndKeepsTargetRows()
        ' The schema creates RefReports_Filters and the rows then drop it, so reading the filters
        ' from this source fails while the RefReports row still exists for Load.
        MakeDatabase("NoFilters.db", "insert into RefReports values (1, 'Sales'); drop table RefReports_Filters;")
        Dim target As String = MakeDatabase("Kept.db", "insert into RefReports_Filters values ('Sales', 'old');")
        Dim messages As List(Of String) = Nothing
        Dim reports As frmReportsNmdb = Connect("secret", messages, "NoFilters")
        reports.cmbReportName.SelectedItem = "Sales"
        reports.txtDB.Text = "Kept"
        Assert.StartsWith("Error occured!", CloseModals(Sub() reports.btnProcess.PerformClick()).Single)
        ' The RefReports row was copied before the failure, yet the target's old filter row
        ' remains, so nothing in the target's filters changed.
        Assert.Equal("RefReports: 1, Sales" & vbLf & "RefReports_Filters: Sales, old", Dump(target))
    End Sub

    <Fact>
    Public Sub ProcessWithoutDestinationAsksForDatabaseName()
        Dim reports As frmReportsNmdb = Connect()
        reports.cmbReportName.SelectedItem = "Sales"
        ' Comparing dumps before and after shows that neither empty destination wrote anything to
        ' the source.
        Dim before As String = Dump(Source)
        Assert.Equal({"Please provide a database name."}, CloseModals(Sub() reports.btnProcess.PerformClick()))
        reports.dbMDB.Checked = True
        Assert.Equal({"Please provide a database name."}, CloseModals(Sub() reports.btnProcess.PerformClick()))
        Assert.Equal(before, Dump(Source))
    End Sub

    <Fact>
    Public Sub ProcessCopiesReportIntoMdb()
        ' This .mdb is built as an SQLite file like the others, since OleDbConnection here opens
        ' the file named by Data Source through SQLite.
        Dim target As String = MakeDatabase("Target.mdb",
            "insert into RefReports values (2, 'Bob''s Orders');" &
            "insert into RefReports_Data values (2, 'old');" &
            "insert into RefReports_Filters values ('Bob''s Orders', 'old');")
        Dim reports As frmReportsNmdb = Connect()
        reports.cmbReportName.SelectedItem = "Bob's Orders"
        reports.dbMDB.Checked = True
        reports.txtmdbname.Text = target
        Assert.Equal({"Data Transferred Successfully"}, CloseModals(Sub() reports.btnProcess.PerformClick()))
        ' 'old' is replaced by 'orders', the filter becomes 'bob', and no sort rows appear because
        ' Source has none for this report.
        Assert.Equal(String.Join(vbLf, {"RefReports: 2, Bob's Orders", "RefReports_Data: 2, orders", "RefReports_Filters: Bob's Orders, bob"}), Dump(target))
    End Sub

    <Fact>
    Public Sub ProcessToMissingMdbShowsOpenErrorAndMakesNoFile()
        Dim reports As frmReportsNmdb = Connect()
        reports.cmbReportName.SelectedItem = "Sales"
        reports.dbMDB.Checked = True
        reports.txtmdbname.Text = Path.Combine(Folder, "missing.mdb")
        ' Only the first message is checked, since more windows may follow the open error.
        Assert.Equal("Error occured! Please ensure the correct path and the .mdb file are selected", CloseModals(Sub() reports.btnProcess.PerformClick()).First)
        ' The connection is opened with FailIfMissing, so a missing path must not produce a new
        ' file.
        Assert.False(System.IO.File.Exists(reports.txtmdbname.Text))
    End Sub
End Class
