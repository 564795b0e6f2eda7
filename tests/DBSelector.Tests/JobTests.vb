Imports System.IO
Imports System.Reflection
Imports DBSelector
Imports TCData

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobTests

    ''' <summary>
    ''' Builds a helper for an ODBC data source. The type is neither SQL Server kind, so
    ''' GetConnectionString puts DSN into Dsn and adds UID and PWD because the user name is not
    ''' blank. It sends Database only for MYSQL, and it adds no Port because ServerPort stays 0.
    ''' </summary>
    Private Shared Function Login(ByVal DSN As String, ByVal Type As TCDataHelper.eDataBaseType, ByVal Database As String) As TCDataHelper
        Dim info As New TCDataHelper.eLoginInfo
        info.Server = DSN
        info.Database = Database
        info.UserName = "sa"
        info.Password = "TCInstall"
        info.DatabaseType = Type
        Dim tc As New TCDataHelper
        tc.LoginInfo = info
        Return tc
    End Function

    ''' <summary>
    ''' Runs a private handler of the form through reflection, with the form as sender and empty
    ''' event args, so a test can drive Load and Click code without showing the window. A misspelt
    ''' name makes GetMethod return Nothing, and the call then fails with NullReferenceException.
    ''' </summary>
    Friend Shared Sub CallFormHandler(ByVal form As frmMain, ByVal Name As String)
        GetType(frmMain).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, New Object() {form, EventArgs.Empty})
    End Sub

    ' The saved login that Main.ClearDatabase works from.
    Friend Shared Sub SetMainLogin(ByVal Server As String, ByVal Database As String, ByVal Type As TCDataHelper.eDataBaseType)
        ' Main's fields are shared by every test, so each one is set here, including a zero port
        ' and a blank connection string, so that values left behind by an earlier test do not
        ' carry into ClearDatabase. The TCDataHelper type is assigned straight to DatabaseVersion
        ' because both enums use the same numbers.
        Main.Server = Server
        Main.Database = Database
        Main.UserName = "sa"
        Main.Password = "TCInstall"
        Main.DatabaseVersion = Type
        Main.DatabasePort = 0
        Main.ConnectionString = ""
    End Sub

    ''' <summary>
    ''' Saves a full login through SaveConfig, with the user name and password stored encrypted,
    ''' then reloads everything with GetConfigSettings, as startup does, and checks that each field
    ''' comes back decrypted and parsed.
    ''' </summary>
    <Fact>
    Public Sub SavedSettingsComeBackAtStart()
        ' As the application framework does at start (AuthenticationMode.Windows).
        Threading.Thread.CurrentPrincipal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent)
        Dim security As New TCSecurity.TCSecurityHelper
        Main.SaveConfig("Server", "MelvaLorMySQL")
        Main.SaveConfig("Database", "MelvaLor")
        Main.SaveConfig("UserName", security.Encrypt3DES("sa"))
        Main.SaveConfig("Password", security.Encrypt3DES("TCInstall"))
        ' "5" is MYSQL's number in both enums, so the check below expects MYSQL.
        Main.SaveConfig("DatabaseVersion", "5")
        Main.SaveConfig("DatabasePort", "3306")
        Main.GetConfigSettings()
        Assert.Equal("MelvaLorMySQL", Main.Server)
        Assert.Equal("sa", Main.UserName)
        Assert.Equal("TCInstall", Main.Password)
        ' The stored text is the Base64 ciphertext, not the password, so reading the raw setting
        ' must not return the plain value.
        Assert.NotEqual("TCInstall", Main.GetConfig("Password"))
        Assert.Equal(Main.DataBaseType.MYSQL, Main.DatabaseVersion)
        Assert.Equal(3306, Main.DatabasePort)
    End Sub

    <Fact>
    Public Sub MainWindowLoadsSettingsDataSourcesAndAddresses()
        ' These are set before Load runs because frmMain_Load reads Main's saved choice to pick
        ' the option button and the data source text.
        Main.Server = "MelvaLorMySQL"
        Main.DatabaseVersion = Main.DataBaseType.MYSQL
        Using form As New frmMain
            CallFormHandler(form, "frmMain_Load")
            Assert.Contains("(" & Main.CurrentVersion.ToString & ")", form.Text)
            Assert.Contains("MelvaLorMySQL", form.cboDataSources.Items.Cast(Of String))
            Assert.Contains("MelvaLorSQLite", form.cboDataSources.Items.Cast(Of String))
            Assert.True(form.optDBMySQL.Checked)
            Assert.Equal("MelvaLorMySQL", form.cboDataSources.Text)
            Assert.Equal("127.0.0.1", form.txtPublicIP.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MySQLPortComesFromMyIniOr3306()
        ' Path.Combine leaves "%Program Files%" as a literal folder name, so this folder sits
        ' under the current directory rather than the real Program Files.
        Dim iniFolder As String = Path.Combine(Environment.CurrentDirectory, "%Program Files%", "MySql", "MySQL Server 5.1")
        Using form As New frmMain
            form.optDBMySQL.Checked = True
            CallFormHandler(form, "SetDBOptions")
            ' No my.ini exists yet, so the MySQL port falls back to 3306.
            Assert.Equal("3306", form.txtDBPort.Text)
            Directory.CreateDirectory(iniFolder)
            ' The port in the [MySQLD] section is the one expected. As ReadINI scans, [client] has
            ' port=3300 but a different section name, "; port=1" is skipped as a comment, and
            ' "PORT = 3310" matches because case is ignored and spaces are trimmed, so the result
            ' is 3310.
            File.WriteAllText(Path.Combine(iniFolder, "my.ini"), "[client]" & vbLf & "port=3300" & vbLf & "[MySQLD]" & vbLf & "; port=1" & vbLf & "PORT = 3310" & vbLf)
            Try
                CallFormHandler(form, "SetDBOptions")
                Assert.Equal("3310", form.txtDBPort.Text)
            Finally
                ' The whole fake folder is removed in Finally, so a failed assert does not leave
                ' my.ini for later runs.
                Directory.Delete(Path.Combine(Environment.CurrentDirectory, "%Program Files%"), True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Location and SystemOptions are filled with known rows, next to an Orders table that holds
    ''' data. ClearDatabase() is expected to empty Orders only. ClearDatabase(True) also empties
    ''' Location, and SystemOptions survives both calls.
    ''' </summary>
    <Theory>
    <InlineData("MelvaLorMySQL", TCDataHelper.eDataBaseType.MYSQL)>
    <InlineData("MelvaLorSQLite", TCDataHelper.eDataBaseType.SQLITE)>
    Public Sub ClearDatabaseEmptiesDataTablesOnly(ByVal DSN As String, ByVal Type As TCDataHelper.eDataBaseType)
        Dim tc As TCDataHelper = Login(DSN, Type, "MelvaLor")
        Dim cs As String = tc.GetConnectionString
        ' The result is not checked, because on a fresh source there is no Orders table to drop.
        tc.ExecuteNonQuery(cs, "DROP TABLE IF EXISTS Orders")
        For Each sql As String In {"CREATE TABLE Orders (ID int)", "INSERT INTO Orders (ID) VALUES (1)",
                                   "DELETE FROM Location", "INSERT INTO Location (LocationID, Name) VALUES (1, 'Store')",
                                   "DELETE FROM SystemOptions", "INSERT INTO SystemOptions (OptionName) VALUES ('Version')"}
            Assert.True(tc.ExecuteNonQuery(cs, sql))
        Next
        SetMainLogin(DSN, "MelvaLor", Type)
        ' Reads the single cell of the first row. CInt is used because providers return COUNT(*)
        ' as different numeric types.
        Dim Count = Function(table As String) CInt(tc.ExecuteDataset(cs, "SELECT COUNT(*) FROM " & table).Tables(0).Rows(0)(0))

        Assert.True(Main.ClearDatabase())
        Assert.Equal(0, Count("Orders"))
        Assert.Equal(1, Count("Location"))
        Assert.Equal(1, Count("SystemOptions"))

        Assert.True(Main.ClearDatabase(True))
        Assert.Equal(0, Count("Location"))
        Assert.Equal(1, Count("SystemOptions"))
        ' Drops the scratch table so the next case starts without it.
        tc.ExecuteNonQuery(cs, "DROP TABLE Orders")
    End Sub

    <Theory>
    <InlineData("MelvaLorMySQL", TCDataHelper.eDataBaseType.MYSQL)>
    <InlineData("MelvaLorSQLite", TCDataHelper.eDataBaseType.SQLITE)>
    Public Sub TestConnectionReadsTheCorporateLocation(ByVal DSN As String, ByVal Type As TCDataHelper.eDataBaseType)
        ' A corporate row with BumpCode 5 is written so that TestDBConnection has a location to
        ' read.
        Dim tc As TCDataHelper = Login(DSN, Type, "MelvaLor")
        Assert.True(tc.ExecuteNonQuery(tc.GetConnectionString, "DELETE FROM Location"))
        Assert.True(tc.ExecuteNonQuery(tc.GetConnectionString, "INSERT INTO Location (LocationID, Name, BumpCode, Corporate) VALUES (1, 'Head Office', 5, 1)"))
        Using form As New frmMain
            form.txtDBServer.Text = DSN
            form.txtDBName.Text = "MelvaLor"
            If Type = TCDataHelper.eDataBaseType.MYSQL Then form.optDBMySQL.Checked = True Else form.optDBSQLite.Checked = True
            CallFormHandler(form, "SetDBOptions")
            ' TestDBConnection is a private function with no parameters, so it is invoked with
            ' Nothing and its boxed result is converted with CBool.
            Assert.True(CBool(GetType(frmMain).GetMethod("TestDBConnection", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)))
            ' The corporate code is kept for the licence check of OK and Apply.
            Assert.Equal(5L, GetType(frmMain).GetField("mTempSystemAccess", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form))
        End Using
    End Sub

    <Fact>
    Public Sub TestConnectionNeedsAnExistingDatabase()
        ' For MYSQL the database name goes into the connection string, so naming a database that
        ' does not exist makes the open fail, and TestConnection returns False.
        Assert.True(Login("MelvaLorMySQL", TCDataHelper.eDataBaseType.MYSQL, "MelvaLor").TestConnection)
        Assert.False(Login("MelvaLorMySQL", TCDataHelper.eDataBaseType.MYSQL, "NoSuchDatabase").TestConnection)
    End Sub

    <Fact>
    Public Sub FailedStatementIsKeptAsLastDataError()
        ' For SQLITE, GetConnectionString sends no Database key, so an empty name is enough here.
        Dim tc As TCDataHelper = Login("MelvaLorSQLite", TCDataHelper.eDataBaseType.SQLITE, "")
        ' ExecuteNonQuery catches the provider error and returns False, keeping the OdbcException
        ' in LastDataError. ExecuteDataset has no Try, so the same failure on the next line
        ' reaches the caller as a throw.
        Assert.False(tc.ExecuteNonQuery(tc.GetConnectionString, "DELETE FROM NoSuchTable"))
        Assert.IsType(Of Odbc.OdbcException)(tc.LastDataError.GetException)
        Assert.Throws(Of Odbc.OdbcException)(Function() tc.ExecuteDataset(tc.GetConnectionString, "SELECT * FROM NoSuchTable"))
    End Sub

    <Fact>
    Public Sub RemoteServerNeedsTheNetworkLicence()
        ' A local server name is expected to pass even with no licence bits.
        Assert.True(Main.CheckNetworkDB("(local)\CyviNia", 0))
        ' A name that /etc/hosts gives this machine under another host name than localhost.
        Dim other As String = (From line In File.ReadAllLines("/etc/hosts")
                               Let names = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                               Where names.Length > 1 AndAlso names(0).StartsWith("127.") AndAlso names(1) <> "localhost" AndAlso Not Environment.MachineName.ToLower.Contains(names(1).ToLower)
                               Select names(1)).First
        ' A name that resolves to this machine but is not recognised as local counts as remote.
        ' &H3F sets every bit below &H40 but not &H40 itself, so (&H3F And &H40) is 0 and the name
        ' is refused, while &H40 passes.
        Assert.False(Main.CheckNetworkDB(other, 0))
        Assert.False(Main.CheckNetworkDB(other, &H3F))
        Assert.True(Main.CheckNetworkDB(other, &H40))
    End Sub

    <Fact>
    Public Sub EncryptedSettingsRoundTripAndEmptyStaysEmpty()
        Dim security As New TCSecurity.TCSecurityHelper
        ' Both methods return an empty string at once, before any Base64 or cipher work.
        Assert.Equal("", security.Encrypt3DES(""))
        Assert.Equal("", security.Decrypt3DES(""))
        ' The embedded space checks that the UTF-8 text and the PKCS7 padding round-trip exactly.
        Assert.Equal("pa ss", security.Decrypt3DES(security.Encrypt3DES("pa ss")))
    End Sub
End Class

Public Class NetworkTesterTests

    <Fact>
    Public Sub PingsAndTestsATcpPort()
        ' Port 0 lets the OS pick a free port, which is then read back from LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Using form As New frmNetworkTester
            form.txtServerName.Text = "127.0.0.1"
            Dim test As MethodInfo = GetType(frmNetworkTester).GetMethod("btnTest_Click", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' The first click uses the form's default test, which the results show is a ping.
            test.Invoke(form, New Object() {form, EventArgs.Empty})
            form.optFirewall.Checked = True
            form.txtServerPort.Value = port
            test.Invoke(form, New Object() {form, EventArgs.Empty})
            ' Stopping the listener makes the third click, a firewall test on the same port, fail.
            listener.Stop()
            test.Invoke(form, New Object() {form, EventArgs.Empty})
            ' Each result line ends in CrLf, so the split leaves a trailing empty string.
            Assert.Equal({"Ping test results for 127.0.0.1 succeeded.",
                          "Firewall test results for 127.0.0.1 at port " & port & " succeeded.",
                          "Firewall test results for 127.0.0.1 at port " & port & " failed.", ""},
                         form.txtResults.Text.Split({ControlChars.CrLf}, StringSplitOptions.None))
        End Using
    End Sub
End Class

Public Class SqlServerTests

    ''' <summary>
    ''' SQL2008 selects SqlClient. With port 0 the data source is the instance name alone, and with
    ''' no trusted connection it uses a SQL login.
    ''' </summary>
    Private Shared Function SqlLogin(ByVal Database As String) As TCDataHelper
        Dim info As New TCDataHelper.eLoginInfo
        info.Server = "(local)\CyviNia"
        info.Database = Database
        info.UserName = "sa"
        info.Password = "TCInstall"
        info.DatabaseType = TCDataHelper.eDataBaseType.SQL2008
        Dim tc As New TCDataHelper
        tc.LoginInfo = info
        Return tc
    End Function

    Private Shared Function NewDatabase(ByVal Name As String) As TCDataHelper
        Dim master As TCDataHelper = SqlLogin("master")
        ' Runs from master because a connection cannot drop its own database. It drops any
        ' leftover copy and creates an empty one in one batch.
        Assert.True(master.ExecuteNonQuery(master.GetConnectionString, "IF EXISTS(SELECT * FROM master..sysdatabases WHERE Name = '" & Name & "') DROP DATABASE [" & Name & "] CREATE DATABASE [" & Name & "]"))
        Return SqlLogin(Name)
    End Function

    <Fact>
    Public Sub ConnectsToMasterButNotToAMissingDatabase()
        Dim tc As TCDataHelper = SqlLogin("master")
        Assert.True(tc.TestConnection)
        ' The first column of sysdatabases is the database name.
        Assert.Equal("master", tc.ExecuteDataset(tc.GetConnectionString, "SELECT * FROM master..sysdatabases WHERE Name = 'MASTER'").Tables(0).Rows(0)(0))
        Assert.False(SqlLogin("NoSuchDatabase").TestConnection)
    End Sub

    <Fact>
    Public Sub ServerDropDownAddsTheInstancesThatAnswer()
        Using form As New frmMain
            JobTests.CallFormHandler(form, "txtDBServer_DropDown")
            ' The drop-down is expected to hold the answering instances in this order.
            Assert.Equal({"(local)\CyviNia", "(local)\MelvaLor", Net.Dns.GetHostName & "\CyviNia"}, form.txtDBServer.Items.Cast(Of String))
        End Using
    End Sub

    ' Runs the action and answers each message box that it shows with the given button; returns their captions.
    Private Shared Function Answering(ByVal Answer As Windows.Forms.DialogResult, ByVal Action As Action) As List(Of String)
        ' A Windows Forms timer ticks only while messages are pumped, and a modal box pumps them
        ' while it waits. Each tick therefore finds the open modal forms that have no result yet,
        ' records their captions and closes them by setting DialogResult. Filtering on None stops
        ' a box that is already answered from being counted twice, and ToList takes a snapshot
        ' before the forms change. This relies on each message box being a modal Form listed in
        ' OpenForms.
        Dim captions As New List(Of String)
        Using timer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.Modal AndAlso f.DialogResult = Windows.Forms.DialogResult.None).ToList
                                           captions.Add(box.Text)
                                           box.DialogResult = Answer
                                       Next
                                   End Sub
            ' The timer starts before the action because the action blocks inside the dialog.
            timer.Start()
            Action()
        End Using
        Return captions
    End Function

    <Fact>
    Public Sub CreateDatabaseRunsTheScriptWithTheTestedChoice()
        Dim master As TCDataHelper = SqlLogin("master")
        Assert.True(master.ExecuteNonQuery(master.GetConnectionString, "IF EXISTS(SELECT * FROM master..sysdatabases WHERE Name = 'CreateTest') DROP DATABASE [CreateTest]"))
        ' A random temp folder holds a script with GO-separated batches. Both Main paths point at
        ' that folder.
        Dim folder As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "MelvaLor.sql"), "CREATE DATABASE [MelvaLor]" & vbCrLf & "GO" & vbCrLf & "CREATE TABLE CATEGORY (ID int)" & vbCrLf & "GO" & vbCrLf)
        Main.ApplicationPath = folder
        Main.CommonDataPath = folder
        ' The choice saved before is not the one on the form.
        Main.DatabaseVersion = Main.DataBaseType.MYSQL
        Main.DatabasePort = 3306
        Using form As New frmMain
            form.txtDBServer.Text = "(local)\CyviNia"
            form.txtDBName.Text = "CreateTest"
            form.optDBv2008.Checked = True
            form.txtDBPort.Text = "0"
            Assert.True(CBool(GetType(frmMain).GetMethod("TestDBConnection", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)))
            ' SqlClient holds the failed open of the missing database for a few seconds; a user is slower.
            SqlClient.SqlConnection.ClearAllPools()
            Dim shown As List(Of String) = Answering(Windows.Forms.DialogResult.Yes, Sub() JobTests.CallFormHandler(form, "btnCreateDatabase_Click"))
            ' The confirmation, answered Yes, must come before the completion notice.
            Assert.Equal({"Confirm Create", "Database Creation"}, shown)
        End Using
        Dim created As TCDataHelper = SqlLogin("CreateTest")
        ' The test reads CATEGORY from CreateTest, the name on the form, so it expects the script
        ' to run against that database rather than the name in its CREATE DATABASE line. Zero rows
        ' proves the table exists, since a missing one makes ExecuteDataset throw.
        Assert.Equal(0, created.ExecuteDataset(created.GetConnectionString, "SELECT * FROM CATEGORY").Tables(0).Rows.Count)
    End Sub

    <Theory>
    <InlineData(TCDataHelper.eDataBaseType.SQL2008)>
    <InlineData(TCDataHelper.eDataBaseType.SQL2005)>
    Public Sub ClearDatabaseEmptiesDataTablesOnly(ByVal Type As TCDataHelper.eDataBaseType)
        Dim tc As TCDataHelper = NewDatabase("ClearTest")
        Dim cs As String = tc.GetConnectionString
        For Each sql As String In {"CREATE TABLE Location (LocationID int)", "CREATE TABLE SystemOptions (OptionName varchar(50))", "CREATE TABLE Orders (ID int)",
                                   "INSERT INTO Location VALUES (1)", "INSERT INTO SystemOptions VALUES ('Version')", "INSERT INTO Orders VALUES (1)"}
            Assert.True(tc.ExecuteNonQuery(cs, sql))
        Next
        JobTests.SetMainLogin("(local)\CyviNia", "ClearTest", Type)
        ' Declared outside the lambda so the result of ClearDatabase can be read after Answering
        ' returns.
        Dim cleared As Boolean
        ' An empty caption list means clearing showed no message box.
        Assert.Empty(Answering(Windows.Forms.DialogResult.OK, Sub() cleared = Main.ClearDatabase()))
        Assert.True(cleared)
        Dim rows As DataRow = tc.ExecuteDataset(cs, "SELECT (SELECT COUNT(*) FROM Orders), (SELECT COUNT(*) FROM Location), (SELECT COUNT(*) FROM SystemOptions)").Tables(0).Rows(0)
        Assert.Equal({0L, 1L, 1L}, rows.ItemArray)
    End Sub

    <Fact>
    Public Sub TestConnectionThenApplySavesTheChoice()
        Dim tc As TCDataHelper = NewDatabase("ApplyTest")
        ' The Location columns that TestDBConnection reads must exist, even with no rows in the
        ' table.
        Assert.True(tc.ExecuteNonQuery(tc.GetConnectionString, "CREATE TABLE Location (BumpCode bigint, Corporate bit)"))
        Threading.Thread.CurrentPrincipal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent)
        Using form As New frmMain
            form.txtDBServer.Text = "(local)\CyviNia"
            form.txtDBName.Text = "ApplyTest"
            form.optDBv2008.Checked = True
            Assert.True(CBool(GetType(frmMain).GetMethod("TestDBConnection", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)))
            JobTests.CallFormHandler(form, "btnApply_Click")
        End Using
        ' Clears the field before reloading, so the asserts that follow prove Apply wrote the
        ' values to the saved settings and did not only leave them in memory.
        Main.Database = ""
        Main.GetConfigSettings()
        Assert.Equal("(local)\CyviNia", Main.Server)
        Assert.Equal("ApplyTest", Main.Database)
        Assert.Equal(Main.DataBaseType.SQL2008, Main.DatabaseVersion)
        Assert.Equal("TCInstall", Main.Password)
    End Sub
End Class
