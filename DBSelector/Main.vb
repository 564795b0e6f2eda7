' Holds the application's shared database connection settings and the helpers around them:
' registry reads and writes, a routine that empties every table, firewall and local database
' service control, file and folder pickers, and an HTTP fetch. GetConfigSettings fills the public
' fields from the machine-wide configuration key through GetConfig and GetRegistryValue.
' GetDataLogin then copies those fields into a login record that ClearDatabase uses, so settings
' must be loaded before a login is built. SetDatabaseTypeVariables derives dateSelector from
' DatabaseVersion and has to run again whenever that field changes. Most helpers catch their own
' errors, show them in a message box and return a neutral value such as False or an empty string
' instead of throwing.
Imports TCData
Imports Microsoft.Win32
Imports System.IO

Module Main
    ''' <summary>
    ''' Connection fields shared by the whole module. GetConfigSettings overwrites them from the
    ''' registry, and GetDataLogin reads them each time it builds a login.
    ''' </summary>
    Public Server As String = ""
    Public Database As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public UseTrusted As Boolean = false
    ''' <summary>
    ''' The initializer gives SQL2008, but GetConfigSettings uses "1" (SQL2K) when the registry has
    ''' no DatabaseVersion value.
    ''' </summary>
    Public DatabaseVersion As DataBaseType = DataBaseType.SQL2008
    Public DatabasePort As Integer = 0
    Public UseDSN As Boolean = False

    Public ConnectionString As String = ""

    ''' <summary>
    ''' Parsed from the assembly's product version string, so that string must be in dotted numeric
    ''' form or module initialization fails.
    ''' </summary>
    Public CurrentVersion As System.Version = New System.Version(Application.ProductVersion)

    ''' <summary>
    ''' Shared per-machine data folder under the common application data directory. The file and
    ''' folder pickers start from here when given no path.
    ''' </summary>
    Public CommonDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CyviNia\MelvaLor")
    Public ApplicationPath As String = Application.StartupPath
    ''' <summary>
    ''' SQL expression for the current date, spliced into queries for the active database type. It
    ''' is kept in step with DatabaseVersion by SetDatabaseTypeVariables.
    ''' </summary>
    Public dateSelector As String = "GETDATE()"

    ''' <summary>
    ''' These numbers are stored in the registry as integers and passed by value into the data
    ''' helper's own database type in GetDataLogin, so they must keep these exact values.
    ''' </summary>
    Public Enum DataBaseType
        SQL2K = 1
        SQL2005 = 2
        MSACCESS = 3
        ORACLE = 4
        MYSQL = 5
        ACCESS2K7 = 6
        SQL2008 = 7
        SQLITE = 8
    End Enum

    ''' <summary>
    ''' Selects the protocol in OpenFireWallPort. BOTH maps to the firewall's any-protocol setting
    ''' rather than to two separate rules.
    ''' </summary>
    Public Enum PortTypes
        TCP = 1
        UDP = 2
        BOTH = 3
    End Enum

    ''' <summary>
    ''' Reads one registry value as a string from the chosen hive. Any failure, including an
    ''' unopenable key or a missing value, yields "" rather than an exception.
    ''' </summary>
    Public Function GetRegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            Dim RKey As RegistryKey = Nothing
            Dim mKey As RegistryKey = Nothing
            Dim ret As String = ""
            ' An unlisted hive leaves RKey as Nothing, so the OpenSubKey call below throws and the
            ' inner Catch returns "".
            Select Case Hive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    RKey = Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    RKey = Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    RKey = Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    RKey = Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    RKey = Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    RKey = Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    RKey = Registry.Users
                Case Else
            End Select
            Try
                ' The key is opened read-only. A missing value reads as "", through ToString on
                ' Nothing, and so does an unlisted hive.
                mKey = RKey.OpenSubKey(Key, False)
                If Not mKey Is Nothing Then
                    ret = mKey.GetValue(ValueName).ToString
                End If
            Catch ex As Exception
                Return "" 'not found, return default
            Finally
                ' Finally closes the opened key on every path, including the early Return inside
                ' the Catch.
                If Not mKey Is Nothing Then mKey.Close()
            End Try
            Return ret
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Selects the first item whose ToString equals str under a case-sensitive comparison. If no
    ''' item matches, the current selection is left as it was.
    ''' </summary>
    Public Sub SetComboBox(ByVal cbo As ComboBox, ByVal str As String)
        Dim i As Integer
        Dim istr As String
        Try
            For i = 0 To cbo.Items.Count - 1
                istr = cbo.Items(i).ToString
                If String.Compare(istr, str) = 0 Then
                    cbo.SelectedIndex = i
                    Exit For
                End If
            Next i
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ' This is used to check if it's a network database
    Public Function CheckNetworkDB() As Boolean
        ' Uses the module's current Server, so GetConfigSettings should have run first.
        Return CheckNetworkDB(Server)
    End Function

    Public Function CheckNetworkDB(ByVal ServerName As String) As Boolean
        ' Passes the module-wide access value as the default mask.
        Return CheckNetworkDB(ServerName, FCSecurity.SYSTEM_Access)
    End Function

    Public Function CheckNetworkDB(ByVal ServerName As String, ByVal SystemAccess As Long) As Boolean
        Try
            ' A zero mask is treated as "not supplied" and replaced with the module-wide value.
            If SystemAccess = 0 Then SystemAccess = FCSecurity.SYSTEM_Access
            If FCSecurity.CheckSystemAccess(&H40, SystemAccess) Then
                'Networking is enabled.  Send out true for a local machine check
                Return True
            End If
            Dim LocalHostName As String
            Dim DataHostName As String
            ' Example: "DBHOST\INSTANCE" is cut to "DBHOST" below, so only the machine part is
            ' resolved through DNS. A name containing "(local)" or this machine's name returns
            ' True before any lookup is made.
            Dim host As String = ServerName
            If host.ToLower.Contains("(local)") Or host.ToLower.Contains(System.Environment.MachineName.ToLower) Then
                Return True
            End If
            If host.IndexOf("\") <> -1 Then
                host = host.Substring(0, host.IndexOf("\"))
            End If
            ' Both names are resolved to canonical host names, and the server counts as local only
            ' when they match. A failed lookup throws and lands in the Catch.
            LocalHostName = System.Net.Dns.GetHostEntry("localhost").HostName
            DataHostName = System.Net.Dns.GetHostEntry(host).HostName
            If LocalHostName <> DataHostName Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return True 'if there is a failure, just allow the operation
        End Try
    End Function

    'This will clear the entire database
    Public Function ClearDatabase() As Boolean
        ' Leaves the location table intact.
        Return ClearDatabase(False)
    End Function

    'This will clear the entire database
    Public Function ClearDatabase(ByVal IncludeLocations As Boolean) As Boolean
        Try
            Dim tc As New TCData.TCDataHelper
            tc.LoginInfo = GetDataLogin()
            Dim ds As New DataSet

            Select Case tc.LoginInfo.DatabaseType
                Case TCDataHelper.eDataBaseType.SQL2K, TCDataHelper.eDataBaseType.SQL2005, TCDataHelper.eDataBaseType.SQL2008

                    ' SQL Server variants list user tables through sysobjects type 'U'. Oracle
                    ' uses user_tables, and SQLite uses sqlite_master.
                    ds = tc.ExecuteDataset(tc.GetConnectionString, "select name from sysobjects where type = 'U'")
                Case TCDataHelper.eDataBaseType.ORACLE

                    ds = tc.ExecuteDataset(tc.GetConnectionString, "select table_name from user_tables")
                Case TCDataHelper.eDataBaseType.MYSQL

                    ' For MySQL the table list comes from a second helper pointed at
                    ' information_schema. The query filters on the configured schema name with
                    ' single quotes doubled, so a name such as O'Brien becomes O''Brien.
                    Dim schemaLogin As TCDataHelper.eLoginInfo = tc.LoginInfo
                    schemaLogin.Database = "information_schema"

                    Dim mytc As New TCData.TCDataHelper
                    mytc.LoginInfo = schemaLogin
                    ds = tc.ExecuteDataset(mytc.GetConnectionString, "select TABLE_NAME from TABLES where TABLE_SCHEMA = '" & Replace(tc.LoginInfo.Database, "'", "''") & "'")

                Case TCDataHelper.eDataBaseType.SQLITE
                    ds = tc.ExecuteDataset(tc.GetConnectionString, "SELECT name FROM sqlite_master WHERE type='table'")
                ' Any other type leaves ds as a new DataSet with no tables, so the Tables(0)
                ' access below throws and the method reports the error and returns False.
                Case Else

            End Select


            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                Dim tblName As String = ds.Tables(0).Rows(i)(0).ToString
                ' Table names are matched case-insensitively. The two system and option tables are
                ' never cleared, and location is cleared only when IncludeLocations is True.
                Select Case tblName.ToLower
                    Case "dtproperties", "systemoptions"
                        'Skip

                    Case "location"
                        If IncludeLocations Then
                            tc.ExecuteNonQuery(tc.GetConnectionString, "DELETE FROM " & tblName)
                        End If

                    Case Else
                        ' The table name is concatenated as listed, without quoting, into the
                        ' DELETE statement.
                        tc.ExecuteNonQuery(tc.GetConnectionString, "DELETE FROM " & tblName)
                End Select
            Next i

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Loads every connection field from the machine-wide configuration key. The stored user name
    ''' and password pass through Decrypt3DES, and the type, trusted flag, port and DSN flag are
    ''' converted from strings with defaults when absent. A conversion error stops the remaining
    ''' assignments, and the fields already set keep their new values.
    ''' </summary>
    Public Sub GetConfigSettings()

        Try
            Dim ts As New TCSecurity.TCSecurityHelper

            Server = GetConfig("Server")
            Database = GetConfig("Database")
            UserName = ts.Decrypt3DES(GetConfig("UserName"))
            Password = ts.Decrypt3DES(GetConfig("Password"))
            DatabaseVersion = CInt(GetConfig("DatabaseVersion", "1"))
            UseTrusted = CBool(GetConfig("UseTrusted", "False"))
            DatabasePort = CInt(GetConfig("DatabasePort", "0"))
            UseDSN = CBool(GetConfig("UseDSN", "False"))
            ConnectionString = GetConfig("ConnectionString", "")
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub SaveConfig(ByVal MyKey As String, ByVal MyValue As String)
        Try
            ' Writes only when the current user is in the Administrators role. Otherwise the call
            ' does nothing and reports nothing.
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                WriteRegistryValue(Registry.LocalMachine, "SOFTWARE\\CyviNia\\MelvaLor\\Configuration", MyKey, MyValue)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub SaveUserConfig(ByVal MyKey As String, ByVal MyValue As String)
        Try

            ' Writes under the current user's hive. GetConfig reads only the machine-wide key, so
            ' values saved here are not returned by it.
            WriteRegistryValue(Registry.CurrentUser, "SOFTWARE\\CyviNia\\MelvaLor\\Configuration", MyKey, MyValue)

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Public Function GetConfig(ByVal MyKey As String) As String
        Return GetConfig(MyKey, "")
    End Function

    ''' <summary>
    ''' A missing key, a missing value or an empty string all give DefaultValue. Example: with no
    ''' DatabasePort value, GetRegistryValue returns Nothing, which compares equal to "" in Visual
    ''' Basic, so "0" is returned.
    ''' </summary>
    Public Function GetConfig(ByVal MyKey As String, ByVal DefaultValue As String) As String
        Try
            Dim tempstring As String = ""
            tempstring = GetRegistryValue(Registry.LocalMachine, "SOFTWARE\\CyviNia\\MelvaLor\\Configuration", MyKey)
            If tempstring = "" Then
                Return DefaultValue
            Else
                Return tempstring
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw registry object, or Nothing if the key exists but the value does not. A
    ''' missing key makes tempKey Nothing, the call throws, and the result is "".
    ''' </summary>
    Public Function GetRegistryValue(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyName As String) As Object
        Try
            Dim tempKey As RegistryKey = RootKey.OpenSubKey(SubKey, False)
            Dim ret As Object = tempKey.GetValue(KeyName)
            tempKey.Close()
            Return ret
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function WriteRegistryValue(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyName As String, ByVal Value As Object) As Boolean
        Try
            ' The value is always stored as a string kind. The five-argument overload shows and
            ' swallows its own errors, and its result is not checked here, so this returns True
            ' once that call returns.
            WriteRegistryValue(RootKey, SubKey, KeyName, Value, RegistryValueKind.String)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


    Public Function WriteRegistryValue(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyName As String, ByVal Value As Object, ByVal ValueType As RegistryValueKind) As Boolean
        Try
            ' CreateSubKey opens the key writable and creates any missing part of the path, so
            ' writing never depends on the key already existing.
            Dim tempKey As RegistryKey = RootKey.CreateSubKey(SubKey)
            tempKey.SetValue(KeyName, Value, ValueType)
            tempKey.Close()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try
    End Function

    Public Function DeleteRegistryValue(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyName As String) As Boolean
        Try
            ' The key is opened writable. A missing key or a missing value throws, which shows an
            ' error and returns False.
            Dim tempKey As RegistryKey = RootKey.OpenSubKey(SubKey, True)
            tempKey.DeleteValue(KeyName)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function DeleteRegistryKey(ByVal RootKey As RegistryKey, ByVal SubKey As String, ByVal KeyToDelete As String) As Boolean
        Try
            ' DeleteSubKey removes only a key without child keys. One that has children throws and
            ' returns False.
            Dim tempKey As RegistryKey = RootKey.OpenSubKey(SubKey, True)
            tempKey.DeleteSubKey(KeyToDelete)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


    'this is to make an http request and return the response text
    Public Function GetHTTPRequest(ByVal url As String) As String
        Dim result As String
        Dim encoding As System.Text.Encoding
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse = Nothing
        Dim MyStream As StreamReader
        Try

            request = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
            ' Three-second timeout. Any failure, including a timeout or an HTTP error status,
            ' returns the same "<Not Available>" text as an empty body, so callers cannot tell
            ' those cases apart.
            request.Timeout = 3000
            request.UserAgent = "MelvaLor Client"
            response = CType(request.GetResponse(), System.Net.HttpWebResponse)

            ' The body is decoded as Windows-1252 whatever the charset the response declares.
            encoding = System.Text.Encoding.GetEncoding(1252) ' Windows default Code Page
            MyStream = New StreamReader(response.GetResponseStream(), encoding)
            result = MyStream.ReadToEnd()
            response.Close()
            MyStream.Close()
            If result = "" Then
                result = "<Not Available>"
            End If
            Return result
        Catch
            If Not response Is Nothing Then response.Close()
            Return "<Not Available>"
        End Try

    End Function

    'This is to verify the Tech Support Code
    Public Function ServiceCodeVerified() As Boolean
        ' Default prompt used when the caller supplies none.
        Dim Message As String = "The following action requires authorization Please call us at (555) 555-0100 to complete this action"
        Return ServiceCodeVerified(Message)
    End Function

    ''' <summary>
    ''' Shows the registration value and the current service code, then accepts the typed code only
    ''' if its upper-case form equals CryptServiceCode of the current code. Cancelling the box
    ''' returns "", which fails unless the encrypted code is empty.
    ''' </summary>
    Public Function ServiceCodeVerified(ByVal Message As String) As Boolean
        Try


            Dim ts As New TCSecurity.TCSecurityHelper
            Dim curNo As String = ts.GetServiceCode
            Dim reg As String = CStr(GetRegistryValue(Registry.LocalMachine, "SOFTWARE\\CyviNia\\MelvaLor\\Registration", "4"))
            Dim sNo As String = InputBox(Message & vbNewLine & "Service Code: " & reg & "-" & curNo, "")

            If sNo.ToUpper <> ts.CryptServiceCode(curNo) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ' This function will set variables relating to the database type
    Public Sub SetDatabaseTypeVariables()
        ' Only the listed types change dateSelector. SQL2005 and the Access types leave whatever
        ' value it already held.
        Select Case DatabaseVersion
            Case DataBaseType.SQL2K, DataBaseType.SQL2008
                dateSelector = "GETDATE()"
            Case DataBaseType.ORACLE
                dateSelector = "SYSDATE"
            Case DataBaseType.MYSQL
                dateSelector = "now()"
            Case DataBaseType.SQLITE
                dateSelector = "current_date"
            Case Else
        End Select

    End Sub

#Region "FireWall Functions"

    ''' <summary>
    ''' Checks only TCP for the given port and address, passing Nothing for the two leading
    ''' arguments. Errors are shown and reported as False.
    ''' </summary>
    Public Function VerifyFirewallPort(ByVal ipAddress As String, ByVal portName As String, ByVal portNumber As Integer) As Boolean
        Try
            Dim NetSecurity As New PrivoLia.PrivoLia
            Return NetSecurity.VerifyOpenPort(Nothing, Nothing, portNumber, ipAddress, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function OpenFireWallPort(ByVal portName As String, ByVal portNumber As Integer) As Boolean
        Try
            ' Defaults to TCP.
            Return OpenFireWallPort(portName, portNumber, PortTypes.TCP)
            

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function OpenFireWallPort(ByVal portName As String, ByVal portNumber As Integer, ByVal portType As PortTypes) As Boolean
        Try
            Dim NetSecurity As New PrivoLia.PrivoLia
            ' Each rule opens the port for all scopes and any IP version. A portType outside the
            ' three cases opens nothing yet still returns True.
            Select Case portType
                Case PortTypes.TCP
                    NetSecurity.GloballyOpenPort(portName, portNumber, NetFwTypeLib.NET_FW_SCOPE_.NET_FW_SCOPE_ALL, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP, NetFwTypeLib.NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY)
                Case PortTypes.UDP
                    NetSecurity.GloballyOpenPort(portName, portNumber, NetFwTypeLib.NET_FW_SCOPE_.NET_FW_SCOPE_ALL, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_UDP, NetFwTypeLib.NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY)

                Case PortTypes.BOTH
                    NetSecurity.GloballyOpenPort(portName, portNumber, NetFwTypeLib.NET_FW_SCOPE_.NET_FW_SCOPE_ALL, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_ANY, NetFwTypeLib.NET_FW_IP_VERSION_.NET_FW_IP_VERSION_ANY)

            End Select
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


#End Region

#Region "File and Folder Open Dialogs"

    Public Function OpenFilePath() As String
        Try
            ' Combining with an empty string yields CommonDataPath itself.
            Return OpenFilePath(Path.Combine(CommonDataPath, ""))
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    Public Function OpenFilePath(ByVal StartupPath As String) As String
        Try
            
            Return OpenFilePath(StartupPath, "All Files (*.*)|*.*")
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' An empty StartupPath falls back to the shared data folder. The dialog result is ignored, so
    ''' a cancelled dialog returns the dialog's empty FileName.
    ''' </summary>
    Public Function OpenFilePath(ByVal StartupPath As String, ByVal filter As String) As String
        Try
            If StartupPath = "" Then
                StartupPath = Path.Combine(CommonDataPath, "")
            End If

            Dim openFile As New OpenFileDialog
            openFile.InitialDirectory = StartupPath
            openFile.Filter = filter
            openFile.ShowDialog()
            Return openFile.FileName
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function


    Public Function OpenFolderPath() As String
        Try
            Return OpenFolderPath(Path.Combine(CommonDataPath, "Backup"))
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' An empty StartupPath falls back to the Backup folder under the shared data folder. On
    ''' cancel, SelectedPath keeps the starting path, so that path is returned rather than "".
    ''' </summary>
    Public Function OpenFolderPath(ByVal StartupPath As String) As String
        Try
            If StartupPath = "" Then
                StartupPath = Path.Combine(CommonDataPath, "Backup")
            End If
            Dim fBrowser As New FolderBrowserDialog
            fBrowser.SelectedPath = StartupPath
            fBrowser.ShowDialog()
            Return fBrowser.SelectedPath
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function


#End Region


    Public Enum DBStatus
        Unknown = -1
        Enabled = 0
        Disabled = 1
    End Enum

    ''' <summary>
    ''' Tries the service names in order. The first existing service set to Automatic or Manual
    ''' gives Enabled, while a disabled or missing service moves on to the next name. If none
    ''' qualifies the result is Disabled, and any exception gives Unknown.
    ''' </summary>
    Public Function GetLocalDatabaseStatus() As DBStatus
        Try
            Dim tSvc As New TCService.ServiceHelper
            Dim ServiceNames() As String = {"MSSQL$MELVALOR", "SQL Server (CYVINIA)"}
            Dim ServName As String = ""
            For i As Integer = 0 To ServiceNames.GetUpperBound(0)
                ServName = ServiceNames(i)
                If ServName <> "" Then
                    If tSvc.CheckIfServiceExists(ServName) Then
                        Select Case tSvc.GetServiceStartupMode(ServName)
                            Case ServiceProcess.ServiceStartMode.Automatic, ServiceProcess.ServiceStartMode.Manual
                                Return DBStatus.Enabled
                            Case ServiceProcess.ServiceStartMode.Disabled

                        End Select
                    Else
                        Continue For
                    End If
                Else
                    Continue For
                End If
            Next
            Return DBStatus.Disabled
        Catch ex As Exception
            Return DBStatus.Unknown

        End Try
    End Function

    ''' <summary>
    ''' Applies the new state to each listed service that exists and skips missing ones. Enabled
    ''' sets Automatic and then starts the service. Disabled stops it first, ignoring stop errors
    ''' such as an already stopped service, and then sets Disabled. Unknown changes nothing and
    ''' returns True.
    ''' </summary>
    Public Function ChangeLocalDatabaseStatus(ByVal newStatus As DBStatus) As Boolean
        Try
            Dim tSvc As New TCService.ServiceHelper
            Dim ServiceNames() As String = {"MSSQL$MELVALOR", "SQL Server (CYVINIA)"}
            Dim ServName As String = ""
            For i As Integer = 0 To ServiceNames.GetUpperBound(0)
                ServName = ServiceNames(i)
                If ServName <> "" Then
                    If tSvc.CheckIfServiceExists(ServName) Then
                        Select Case newStatus
                            Case DBStatus.Enabled
                                tSvc.SetServiceState(ServName, ServiceProcess.ServiceStartMode.Automatic)
                                tSvc.StartService(ServName)
                            Case DBStatus.Disabled
                                Try
                                    tSvc.StopService(ServName)
                                Catch
                                End Try
                                tSvc.SetServiceState(ServName, ServiceProcess.ServiceStartMode.Disabled)
                        End Select

                    End If
                Else
                    ' Only an empty entry in the name list returns False.
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Public Function GetDataLogin() As TCDataHelper.eLoginInfo
        Return GetDataLogin(False)
    End Function

    ''' <summary>
    ''' Copies the current module fields into a new login record. With UseMasterTable the database
    ''' is replaced by "master" and every other field is kept. DatabaseVersion is assigned by its
    ''' numeric value to the helper's own type.
    ''' </summary>
    Public Function GetDataLogin(ByVal UseMasterTable As Boolean) As TCDataHelper.eLoginInfo
        Dim login As New TCData.TCDataHelper.eLoginInfo
        login.Server = Server
        If UseMasterTable Then
            login.Database = "master"
        Else
            login.Database = Database
        End If

        login.UserName = UserName
        login.Password = Password
        login.UseTrustedConnection = UseTrusted
        login.DatabaseType = DatabaseVersion
        login.ServerPort = DatabasePort
        login.ConnectionString = ConnectionString
        login.UseDSN = UseDSN
        Return login

    End Function


End Module
