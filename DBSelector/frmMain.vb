' Windows form that lets the user choose, check and prepare the application's database connection:
' one of five database kinds, plus server, database name, credentials, port and a raw connection
' string. Most actions build a fresh TCDataHelper login from the current controls rather than from
' the saved settings, so untested edits are what gets used. The field bCheckConnection gates the
' Create, Attach and Clear buttons. It is cleared only when TestDBConnection finds the server
' reachable, and it is set again whenever the server text changes. OK and Apply run Validation and
' then SaveChanges, which push the values into Main's shared properties and, through
' SaveConfigSettings, into two settings stores. SetDBOptions runs on load and on every
' database-kind click to enable the matching controls and fill in a port.
Imports PrivoLia
Imports TCData.SqlServer
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports OdbcDotNet

Public Class frmMain

#Region "Private Variables And Procedures"
    'Local Variables
    Private bCheckConnection As Boolean = True
    ''' <summary>
    ''' Starts from FCSecurity.SYSTEM_Access and is replaced by the corporate code that
    ''' TestDBConnection reads from the database. Validation passes it to Main.CheckNetworkDB, so OK
    ''' or Apply without a successful test in this session checks the starting value.
    ''' </summary>
    Private mTempSystemAccess As Long = FCSecurity.SYSTEM_Access

    ''' <summary>
    ''' Two-stage server test. It first connects to a server-level database, then retries the same
    ''' login with the typed database name. True means the server is reachable: a failure of the
    ''' second stage still returns True, which lets the Test button tell "server unreachable" apart
    ''' from "database missing". The integrity query and the network-license check run only when
    ''' both stages succeed, and only that path, or a missing database, opens the bCheckConnection
    ''' gate.
    ''' </summary>
    Private Function TestDBConnection() As Boolean
        Try
            Dim cData As New TCData.TCDataHelper
            Dim cLogin As TCData.TCDataHelper.eLoginInfo
            cLogin = New TCData.TCDataHelper.eLoginInfo
            With cLogin
                .Server = txtDBServer.Text
                .UserName = txtDBUserName.Text
                .Password = txtDBPassword.Text
                .UseTrustedConnection = chkUseTrusted.Checked
                ' For both SQL Server kinds the first attempt targets master, so it succeeds even
                ' before the named database exists. The DSN-based kinds connect to the typed name
                ' straight away. If no option is checked, Database and DatabaseType are left
                ' unset.
                If optDBv2000.Checked = True Then
                    .Database = "master"
                    .DatabaseType = TCData.TCDataHelper.eDataBaseType.SQL2K
                    .UseDSN = False
                ElseIf optDBv2008.Checked = True Then
                    .Database = "master"
                    .DatabaseType = TCData.TCDataHelper.eDataBaseType.SQL2008
                    .UseDSN = False
                ElseIf optDBOracle.Checked = True Then
                    .Database = txtDBName.Text
                    .DatabaseType = TCData.TCDataHelper.eDataBaseType.ORACLE
                    .UseDSN = True
                ElseIf optDBMySQL.Checked = True Then
                    .Database = txtDBName.Text
                    .DatabaseType = TCData.TCDataHelper.eDataBaseType.MYSQL
                    ' Val reads leading digits and ignores the rest, so "3306x" gives 3306 and a
                    ' blank or non-numeric box gives 0. Only MySQL sends a port here; SQLite sends
                    ' 0.
                    .ServerPort = Val(txtDBPort.Text)
                    .UseDSN = True
                ElseIf optDBSQLite.Checked = True Then
                    .Database = txtDBName.Text
                    .DatabaseType = TCData.TCDataHelper.eDataBaseType.SQLITE
                    .ServerPort = 0
                    .UseDSN = True
                End If
                .ConnectionString = txtConnectionString.Text
            End With
            cData.LoginInfo = cLogin
            ' A failure of the first stage shows no message here; the caller reports it.
            If cData.TestConnection = True Then
                ' Only Database is switched, so the second stage reuses the server, credentials,
                ' type and port that just worked.
                cLogin.Database = txtDBName.Text
                cData.LoginInfo = cLogin
                If cData.TestConnection = True Then
                    'Integrity Test
                    Dim vDS As DataSet = cData.ExecuteDataset(cData.GetConnectionString, "SELECT BumpCode FROM Location WHERE Corporate = 1")
                    Dim vCorpCode As Long = 0
                    If vDS.Tables(0).Rows.Count > 0 Then
                        vCorpCode = vDS.Tables(0).Rows(0).Item(0)
                    End If
                    ' The license check uses the raw server text and the code just read. On
                    ' refusal it shows its own message and returns False, so the Test button then
                    ' also shows its server failure message.
                    If Main.CheckNetworkDB(txtDBServer.Text, vCorpCode) = False Then
                        MessageBox.Show("The server you are trying to connect to is not licensed to be used in a network environment." & vbNewLine & vbNewLine & "Please contact CyviNia to learn how to get a network license.", "Database Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        bCheckConnection = True
                        Return False
                    Else
                        bCheckConnection = False
                        ' The code is kept so that Validation checks the same value when OK or
                        ' Apply is pressed later.
                        mTempSystemAccess = vCorpCode
                        Return True
                    End If
                Else
                    ' The server answered but the named database did not. The gate still opens so
                    ' Create Database can build the missing database.
                    bCheckConnection = False
                    Return True
                End If
            Else
                bCheckConnection = True
                Return False
            End If
        Catch ex As Exception
            ' Any exception is shown in full and reported as a failed test; bCheckConnection keeps
            ' its previous value.
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One-step test against the typed database name, using every field on the form. It only
    ''' reports success and neither checks the license nor touches bCheckConnection. The type is
    ''' chosen as a Main.DataBaseType and assigned to the TCData login, which converts it by its
    ''' underlying number, so the two enumerations have to number their members alike.
    ''' </summary>
    Private Function TestConnection() As Boolean
        Try
            Dim cData As New TCData.TCDataHelper
            Dim cLogin As TCData.TCDataHelper.eLoginInfo
            cLogin = New TCData.TCDataHelper.eLoginInfo
            cLogin.Server = txtDBServer.Text
            cLogin.Database = txtDBName.Text
            cLogin.UserName = txtDBUserName.Text
            cLogin.Password = txtDBPassword.Text
            ' Falls back to SQL2008 when no option is checked, whereas TestDBConnection leaves the
            ' type unset in that case.
            Dim vdbType As Main.DataBaseType = Main.DataBaseType.SQL2008
            If optDBv2000.Checked = True Then
                vdbType = Main.DataBaseType.SQL2K
                cLogin.UseDSN = False
            ElseIf optDBv2008.Checked = True Then
                vdbType = Main.DataBaseType.SQL2008
                cLogin.UseDSN = False
            ElseIf optDBOracle.Checked = True Then
                vdbType = Main.DataBaseType.ORACLE
                cLogin.UseDSN = True
            ElseIf optDBMySQL.Checked = True Then
                vdbType = Main.DataBaseType.MYSQL
                cLogin.UseDSN = True
            ElseIf optDBSQLite.Checked = True Then
                vdbType = Main.DataBaseType.SQLITE
                cLogin.UseDSN = True
            End If
            cLogin.DatabaseType = vdbType
            ' Unlike TestDBConnection, this test sends the port for every kind, including both SQL
            ' Server kinds.
            cLogin.ServerPort = Val(txtDBPort.Text)
            cLogin.UseTrustedConnection = chkUseTrusted.Checked
            cLogin.ConnectionString = txtConnectionString.Text
            cData.LoginInfo = cLogin
            If cData.TestConnection = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gate for OK and Apply: the database must answer first, then the license check runs with the
    ''' code kept in mTempSystemAccess. Each refusal shows its own message and returns False before
    ''' anything is saved.
    ''' </summary>
    Private Function Validation() As Boolean
        Try
            If TestConnection() = False Then
                MessageBox.Show("Unable to connect to database" & vbNewLine & "Please re-check the database information and try again", "Database Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' If no successful TestDBConnection ran in this session, mTempSystemAccess still holds
            ' its starting value. On refusal, focus returns to the server box so the user can
            ' correct it.
            If Main.CheckNetworkDB(txtDBServer.Text, mTempSystemAccess) = False Then
                MessageBox.Show("The server you are trying to connect to is not licensed to be used in a network environment." & vbNewLine & vbNewLine & "Please contact CyviNia to learn how to get a network license.", "Database Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDBServer.Focus()
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' True when the server or database text differs from Main's current values. Changes to
    ''' credentials, port or database kind alone give False.
    ''' </summary>
    Private Function DatabaseChanged() As Boolean
        Try
            If txtDBServer.Text <> Main.Server Then Return True
            If txtDBName.Text <> Main.Database Then Return True
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Copies the form into Main's properties, then persists through SaveConfigSettings, which
    ''' copies them again and also sets UseTrusted. Last, it offers to disable the local database
    ''' when the chosen server looks remote. Returns True once the save has run, whatever the user
    ''' answers to that offer.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        Try
            Main.Server = txtDBServer.Text
            Main.Database = txtDBName.Text
            Main.UserName = txtDBUserName.Text
            Main.Password = txtDBPassword.Text
            ' Val turns a blank or non-numeric port into 0.
            Main.DatabasePort = Val(txtDBPort.Text)
            If optDBv2000.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQL2K
                Main.UseDSN = False
            ElseIf optDBv2008.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQL2008
                Main.UseDSN = False
            ElseIf optDBOracle.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.ORACLE
                Main.UseDSN = True
            ElseIf optDBMySQL.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.MYSQL
                Main.UseDSN = True
            ElseIf optDBSQLite.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQLITE
                Main.UseDSN = True
            End If
            Main.ConnectionString = txtConnectionString.Text
            ' This must run before the remote check below, so the new server is saved even if
            ' disabling the local database later fails.
            SaveConfigSettings()
            ' The server counts as remote when its text contains neither "(local)" nor the machine
            ' name, ignoring case. This is a substring test: on a machine named "PC", the server
            ' "PC2\X" counts as local. An IP address of this same machine counts as remote.
            If txtDBServer.Text.ToLower.Contains("(local)") = False And txtDBServer.Text.ToLower.Contains(Environment.MachineName.ToLower) = False Then
                If Main.GetLocalDatabaseStatus = Main.DBStatus.Enabled Then
                    ' MessageBox.Show returns a DialogResult, and it is compared with
                    ' MsgBoxResult.Yes; both enumerations give Yes the value 6, so the test
                    ' matches a Yes click.
                    Dim rUserResult As MsgBoxResult = MessageBox.Show("You have chosen to use a database not located on this computer." & vbNewLine & vbNewLine & "To improve system resources, it is recommended that you disable this machines MelvaLor database." & vbNewLine & vbNewLine & "Do you wish to disable this database now?", "Database Change", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If rUserResult = MsgBoxResult.Yes Then
                        If Main.ChangeLocalDatabaseStatus(Main.DBStatus.Disabled) = True Then
                            MessageBox.Show("Your local database is now DISABLED.", "Database Status", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("Failed to set your local database to DISABLED.", "Database Status", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#End Region

#Region "Form Events"
    ''' <summary>
    ''' Puts the version in the title, lists the ODBC data sources, copies the saved settings into
    ''' the controls, applies SetDBOptions and shows the local and public IP addresses. The outer
    ''' Catch is empty, so a failure after the ODBC block silently stops filling whatever comes
    ''' later.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = Me.Text & " (" & Main.CurrentVersion.ToString & ")"
            Dim pNames As SortedList
            Dim i As Integer
            Try
                Dim odbcSourceMgr As New OdbcDataSourceManager
                ' The names are the keys of a SortedList, so they are added in sorted order. A
                ' failure clears any partial list and shows the error, but loading continues.
                pNames = odbcSourceMgr.GetAllDataSourceNames()
                For i = 0 To pNames.Count - 1
                    Dim strName As String
                    strName = CStr(pNames.GetKey(i))
                    Me.cboDataSources.Items.Add(strName)
                Next
            Catch ex As Exception
                Me.cboDataSources.Items.Clear()
                MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Empty saved values leave the designer's defaults in place.
            If Main.Server <> "" Then txtDBServer.Text = Main.Server
            If Main.Database <> "" Then txtDBName.Text = Main.Database
            If Main.UserName <> "" Then txtDBUserName.Text = Main.UserName
            If Main.Password <> "" Then txtDBPassword.Text = Main.Password
            chkUseTrusted.Checked = Main.UseTrusted
            ' If the saved version matches none of these, no option is checked and SetDBOptions
            ' takes its final branch.
            If Main.DatabaseVersion = Main.DataBaseType.SQL2K Then
                optDBv2000.Checked = True
            ElseIf Main.DatabaseVersion = Main.DataBaseType.SQL2008 Then
                optDBv2008.Checked = True
            ElseIf Main.DatabaseVersion = Main.DataBaseType.ORACLE Then
                optDBOracle.Checked = True
            ElseIf Main.DatabaseVersion = Main.DataBaseType.MYSQL Then
                optDBMySQL.Checked = True
            ElseIf Main.DatabaseVersion = Main.DataBaseType.SQLITE Then
                optDBSQLite.Checked = True
            End If
            txtConnectionString.Text = Main.ConnectionString
            ' Called directly, not through a click. SetDBOptions reads only the checked states, so
            ' the forwarded sender and arguments do not matter.
            SetDBOptions(sender, e)
            'Get IP address information
            'create host entry
            Try
                Dim myHost As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
                Dim j As Integer

                ' Each IPv4 address overwrites the previous one, so the last IPv4 address in the
                ' list is shown. With none, the box keeps its designer text.
                For j = 0 To myHost.AddressList.Length - 1
                    If myHost.AddressList(j).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        txtLocalIP.Text = myHost.AddressList(j).ToString()
                    End If
                Next
            Catch
                txtLocalIP.Text = "<Not Available>"
            End Try
            ' The request returns a string directly, so the form waits for the reply before it
            ' finishes loading.
            txtPublicIP.Text = Main.GetHTTPRequest("http://www.vendor.example/getmyip.asp")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The form closes only when both validation and saving succeed. Otherwise it stays open with
    ''' the user's edits, and the cursor is reset on every path.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If Validation() = True Then
                If SaveChanges() = True Then
                    Me.Close()
                End If
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without saving. Anything already written by Apply, Create Database or SaveChanges
        ' stays saved.
        Me.Close()
    End Sub

    Private Sub txtDBServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDBServer.TextChanged
        ' Programmatic edits count too, such as slash replacement, picking a data source, or the
        ' Locate button. Any of them closes the gate until the next successful test.
        bCheckConnection = True
    End Sub

    ''' <summary>
    ''' Forward slashes become backslashes first, so "PC/SQL" becomes "PC\SQL". That edit fires
    ''' TextChanged and closes the gate before the test, so the gate reflects only this test. The
    ''' outcome is one of three messages: server failed, database missing, or success.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        Me.Cursor = Cursors.AppStarting
        Try
            txtDBServer.Text = txtDBServer.Text.Replace("/", "\")
            If TestDBConnection() = False Then
                MessageBox.Show("Server Does Not Exist or Access Is Denied", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Reached only when the server stage passed. It repeats the test against the typed
                ' database with the port for all kinds, so a missing database gives the warning
                ' rather than the error.
                If TestConnection() = False Then
                    MessageBox.Show("Database Does Not Exist or Access Is Denied" & vbNewLine & "Please create a new database or check your security settings", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("Connection Succeeded to " & txtDBServer.Text & " database", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Placed after the Try so the cursor is reset even after an error message.
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds or rebuilds the named database from the bundled script. It needs a passed server test
    ''' first. An existing database of that name will be dropped, so that path asks twice, with No
    ''' as the default, and then requires Main.ServiceCodeVerified. A new name needs only one
    ''' confirmation.
    ''' </summary>
    Private Sub btnCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDatabase.Click
        If bCheckConnection = True Then
            MessageBox.Show("You must first test the connection before creating the database", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnTestConnection.Focus()
            Exit Sub
        End If
        Try
            Dim cData As New TCData.TCDataHelper
            Dim rDS As DataSet
            Dim cLogin As TCData.TCDataHelper.eLoginInfo
            cLogin = New TCData.TCDataHelper.eLoginInfo
            cLogin.Server = txtDBServer.Text
            cLogin.Database = "master"
            cLogin.UserName = txtDBUserName.Text
            cLogin.Password = txtDBPassword.Text
            ' The type and port just tested on the form, which need not be saved yet. Create is
            ' enabled only for the two SQL Server options.
            cLogin.DatabaseType = If(optDBv2000.Checked, TCData.TCDataHelper.eDataBaseType.SQL2K, TCData.TCDataHelper.eDataBaseType.SQL2008)
            ' Val gives 0 for a blank or non-numeric port.
            cLogin.ServerPort = Val(txtDBPort.Text)
            cLogin.UseTrustedConnection = chkUseTrusted.Checked
            cData.LoginInfo = cLogin
            ' The name is placed inside a quoted literal with single quotes doubled, so O'Hare
            ' becomes 'O''Hare'.
            rDS = cData.ExecuteDataset(cData.GetConnectionString, "SELECT * FROM master..sysdatabases WHERE Name = '" & txtDBName.Text.Replace("'", "''") & "'")
            If rDS.Tables(0).Rows.Count > 0 Then
                Dim RtnCode As Integer = MessageBox.Show("WARNING!" & vbNewLine & vbNewLine & "The following action will PERMANANTELY DELETE your database and will be UNRECOVERABLE!!!!!" & vbNewLine & vbNewLine & "ARE YOU SURE YOU WISH TO DO THIS?", "Confirm Database Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                ' The result is stored as an Integer and compared with DialogResult.No; only No
                ' cancels.
                If RtnCode = Windows.Forms.DialogResult.No Then
                    MessageBox.Show("Action Cancelled", "Delete Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                RtnCode = MessageBox.Show("WARNING!" & vbNewLine & vbNewLine & "ARE YOU ABSOLUTELY SURE YOU WANT TO DELETE THE " & txtDBName.Text.ToUpper & " DATABASE?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                If RtnCode = Windows.Forms.DialogResult.No Then
                    MessageBox.Show("Action Cancelled", "Delete Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Checked last, so the service code is asked for only after both confirmations.
                If Main.ServiceCodeVerified() = False Then
                    MessageBox.Show("Action Cancelled", "Delete Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                Dim RtnCode As Integer = MessageBox.Show("Are you sure you wish to create a database named " & txtDBName.Text & " on the " & txtDBServer.Text & " server?", "Confirm Create", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                ' Declining here leaves without a message, unlike the delete path.
                If RtnCode = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            Me.Cursor = Cursors.WaitCursor
            ' A missing script file throws into the Catch at this point, after the confirmations
            ' but before anything is dropped.
            Dim vIOStream As IO.StreamReader = New IO.StreamReader(IO.Path.Combine(Main.ApplicationPath, "MelvaLor.sql"))
            Dim vSQL As String = vIOStream.ReadToEnd()
            vIOStream.Close()
            ' The script's bracketed placeholder name is replaced with the typed name, with
            ' closing brackets doubled; for example A]B becomes [A]]B].
            vSQL = vSQL.Replace("[MelvaLor]", "[" & txtDBName.Text.Replace("]", "]]") & "]")

            ' GO on a line of its own is a client-side batch separator that the server does not
            ' accept. Each such line becomes a null character, and the script is split there so
            ' each batch runs separately. A GO inside a word, as in CATEGORY, stays.
            vSQL = System.Text.RegularExpressions.Regex.Replace(vSQL, "^\s*GO\s*$", vbNullChar, System.Text.RegularExpressions.RegexOptions.Multiline)
            ' Adjacent separators leave empty pieces, and the loop below skips them.
            Dim SQLArray As String() = vSQL.Split(vbNullChar)
            ' The drop-and-create must run from master, because a connection cannot drop the
            ' database it is using.
            cLogin.Database = "master"
            cData.LoginInfo = cLogin
            ' The name is escaped twice: quotes doubled inside the existence check, and brackets
            ' doubled inside the identifiers.
            Dim vTemp As String = "IF EXISTS(SELECT * FROM master..sysdatabases WHERE Name = '" & txtDBName.Text.Replace("'", "''") & "') DROP DATABASE [" & txtDBName.Text.Replace("]", "]]") & "] CREATE DATABASE [" & txtDBName.Text.Replace("]", "]]") & "]"
            Dim rtnRslt As Boolean
            cData.ExecuteNonQuery(cData.GetConnectionString, vTemp)
            ' Switching the login to the new database makes every script batch run inside it.
            cLogin.Database = txtDBName.Text
            cData.LoginInfo = cLogin
            Dim i As Integer
            For i = 0 To SQLArray.GetUpperBound(0)
                ' Skips blank batches, and any batch containing CREATE DATABASE because the
                ' database was already created above. The text match is case-sensitive.
                If SQLArray(i).Trim <> "" And SQLArray(i).Trim.Contains("CREATE DATABASE") = False Then
                    rtnRslt = cData.ExecuteNonQuery(cData.GetConnectionString, SQLArray(i).Trim)
                    If rtnRslt = False Then
                        ' The first failing batch stops the loop. Earlier batches stay applied, so
                        ' the database is left partly built, and the error goes to the Catch.
                        Throw cData.LastDataError.GetException
                    End If
                ElseIf SQLArray(i).Trim.Contains("CREATE DATABASE") = True Then

                End If
            Next
            ' Saves what is on the form now, so the new database becomes the configured one
            ' without pressing OK.
            SaveConfigSettings()
            ' Copies each .sql file from the application folder to the common data folder, unless
            ' a file with that name already exists there. Existing copies are not overwritten.
            Dim files As String() = IO.Directory.GetFiles(Main.ApplicationPath, "*.sql")
            Dim a As Integer
            For a = 0 To files.GetUpperBound(0)
                If IO.File.Exists(IO.Path.Combine(Main.CommonDataPath, IO.Path.GetFileName(files(a)))) = False Then
                    IO.File.Copy(files(a), IO.Path.Combine(Main.CommonDataPath, IO.Path.GetFileName(files(a))))
                End If
            Next
            Me.Cursor = Cursors.Default
            MessageBox.Show("Database created sucessfully", "Database Creation", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, including the early Exit Sub returns.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes each field twice: to Main.SaveConfig, and through SaveSetting under the product name
    ''' and the Database section. User name and password go through Encrypt3DES first. It then
    ''' updates Main's properties in memory and calls SetDatabaseTypeVariables. The connection
    ''' string goes only to Main.SaveConfig. Errors are shown and swallowed, so callers carry on as
    ''' if it succeeded.
    ''' </summary>
    Private Sub SaveConfigSettings()
        Try
            Dim cSecure As New TCSecurity.TCSecurityHelper
            Main.SaveConfig("Server", txtDBServer.Text)
            Main.SaveConfig("Database", txtDBName.Text)
            Main.SaveConfig("UserName", cSecure.Encrypt3DES(txtDBUserName.Text))
            Main.SaveConfig("Password", cSecure.Encrypt3DES(txtDBPassword.Text))
            Main.SaveConfig("UseTrusted", chkUseTrusted.Checked)
            Main.SaveConfig("DatabasePort", Val(txtDBPort.Text))
            Main.SaveConfig("ConnectionString", txtConnectionString.Text)
            'Save settings to older version
            SaveSetting(My.Application.Info.ProductName, "Database", "Server", txtDBServer.Text)
            SaveSetting(My.Application.Info.ProductName, "Database", "Database", txtDBName.Text)
            SaveSetting(My.Application.Info.ProductName, "Database", "UserName", cSecure.Encrypt3DES(txtDBUserName.Text))
            SaveSetting(My.Application.Info.ProductName, "Database", "Password", cSecure.Encrypt3DES(txtDBPassword.Text))
            SaveSetting(My.Application.Info.ProductName, "Database", "UseTrusted", chkUseTrusted.Checked)
            SaveSetting(My.Application.Info.ProductName, "Database", "DatabasePort", Val(txtDBPort.Text))
            ' With no option checked, neither store receives DatabaseVersion or UseDSN, and Main
            ' keeps its old values for both.
            If optDBv2000.Checked = True Then
                SaveSetting(My.Application.Info.ProductName, "Database", "DatabaseVersion", Main.DataBaseType.SQL2K)
                Main.SaveConfig("DatabaseVersion", Main.DataBaseType.SQL2K)
                SaveSetting(My.Application.Info.ProductName, "Database", "UseDSN", False)
                Main.SaveConfig("UseDSN", False)
            ElseIf optDBv2008.Checked = True Then
                SaveSetting(My.Application.Info.ProductName, "Database", "DatabaseVersion", Main.DataBaseType.SQL2008)
                Main.SaveConfig("DatabaseVersion", Main.DataBaseType.SQL2008)
                SaveSetting(My.Application.Info.ProductName, "Database", "UseDSN", False)
                Main.SaveConfig("UseDSN", False)
            ElseIf optDBOracle.Checked = True Then
                SaveSetting(My.Application.Info.ProductName, "Database", "DatabaseVersion", Main.DataBaseType.ORACLE)
                Main.SaveConfig("DatabaseVersion", Main.DataBaseType.ORACLE)
                SaveSetting(My.Application.Info.ProductName, "Database", "UseDSN", True)
                Main.SaveConfig("UseDSN", True)
            ElseIf optDBMySQL.Checked = True Then
                SaveSetting(My.Application.Info.ProductName, "Database", "DatabaseVersion", Main.DataBaseType.MYSQL)
                Main.SaveConfig("DatabaseVersion", Main.DataBaseType.MYSQL)
                SaveSetting(My.Application.Info.ProductName, "Database", "UseDSN", True)
                Main.SaveConfig("UseDSN", True)
            ElseIf optDBSQLite.Checked = True Then
                SaveSetting(My.Application.Info.ProductName, "Database", "DatabaseVersion", Main.DataBaseType.SQLITE)
                Main.SaveConfig("DatabaseVersion", Main.DataBaseType.SQLITE)
                SaveSetting(My.Application.Info.ProductName, "Database", "UseDSN", True)
                Main.SaveConfig("UseDSN", True)
            End If
            Main.Server = txtDBServer.Text
            Main.Database = txtDBName.Text
            Main.UserName = txtDBUserName.Text
            Main.Password = txtDBPassword.Text
            Main.UseTrusted = chkUseTrusted.Checked
            Main.DatabasePort = Val(txtDBPort.Text)
            Main.ConnectionString = txtConnectionString.Text
            If optDBv2000.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQL2K
                Main.UseDSN = False
            ElseIf optDBv2008.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQL2008
                Main.UseDSN = False
            ElseIf optDBOracle.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.ORACLE
                Main.UseDSN = True
            ElseIf optDBMySQL.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.MYSQL
                Main.UseDSN = True
            ElseIf optDBSQLite.Checked = True Then
                Main.DatabaseVersion = Main.DataBaseType.SQLITE
                Main.UseDSN = True
            End If
            ' Must come after DatabaseVersion is assigned so that it sees the new kind.
            Main.SetDatabaseTypeVariables()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches an existing .mdf data file to the server. It needs a passed server test first. The
    ''' dialog's starting folder comes from the saved Main.DatabaseVersion, not from the option now
    ''' checked. SQLite sets no starting folder.
    ''' </summary>
    Private Sub btnAttachDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttachDB.Click
        Try
            If bCheckConnection = True Then
                MessageBox.Show("You must first test the connection before creating the database", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnTestConnection.Focus()
                Exit Sub
            End If
            Dim dialog As New OpenFileDialog
            dialog.Filter = "MelvaLor Databases (*.mdf)|*.mdf"
            If Main.DatabaseVersion = Main.DataBaseType.SQL2K Then
                dialog.InitialDirectory = "C:\Program Files\Microsoft SQL Server\MSSQL$MELVALOR\Data"
            ElseIf Main.DatabaseVersion = Main.DataBaseType.SQL2008 Then
                dialog.InitialDirectory = "C:\Program Files\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQL\Data"
            ElseIf Main.DatabaseVersion = Main.DataBaseType.ORACLE Then
                dialog.InitialDirectory = "C:\"
            ElseIf Main.DatabaseVersion = Main.DataBaseType.MYSQL Then
                dialog.InitialDirectory = "C:\ProgramData\MySQL\MySQL Server 5.1\data"
            End If
            ' The dialog's result is ignored. Cancel leaves FileName empty, which the next check
            ' treats as no selection.
            dialog.ShowDialog()
            If dialog.FileName <> "" Then
                Dim cData As New TCData.TCDataHelper
                Dim cLogin As TCData.TCDataHelper.eLoginInfo
                cLogin = New TCData.TCDataHelper.eLoginInfo
                cLogin.Server = txtDBServer.Text
                cLogin.Database = "master"
                cLogin.UserName = txtDBUserName.Text
                cLogin.Password = txtDBPassword.Text
                ' Only the two SQL Server options enable this button, so any choice other than
                ' SQL2K is sent as SQL2008.
                cLogin.DatabaseType = If(optDBv2000.Checked, TCData.TCDataHelper.eDataBaseType.SQL2K, TCData.TCDataHelper.eDataBaseType.SQL2008)
                cLogin.ServerPort = Val(txtDBPort.Text)
                cLogin.UseTrustedConnection = chkUseTrusted.Checked
                cData.LoginInfo = cLogin
                ' The database is named after the file without its extension, so Shop.mdf attaches
                ' as Shop. Quotes are doubled in both the name and the path inside the N''
                ' literals.
                Dim rtnRslt As Boolean = cData.ExecuteNonQuery(cData.GetConnectionString, "Exec sp_attach_db @dbName = N'" & IO.Path.GetFileNameWithoutExtension(dialog.FileName).Replace("'", "''") & "', @filename1 = N'" & dialog.FileName.Replace("'", "''") & "'")
                If rtnRslt = False Then
                    Throw cData.LastDataError.GetException
                End If
                MessageBox.Show("Database attached sucessfully.", "Attach Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Me.Cursor = Cursors.WaitCursor
        ' Same as OK but keeps the form open. The result of SaveChanges is not used.
        If Validation() = True Then SaveChanges()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Empties the configured database through Main.ClearDatabase. It needs a passed server test,
    ''' two confirmations with No as the default, and a verified service code. Only success shows a
    ''' message here.
    ''' </summary>
    Private Sub btnClearDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearDatabase.Click
        If bCheckConnection = True Then
            MessageBox.Show("You must first test the connection before creating the database", "Test Connection", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnTestConnection.Focus()
            Exit Sub
        End If
        Try
            Dim RtnCode As Integer = MessageBox.Show("WARNING!" & vbNewLine & vbNewLine & "The following action will PERMANANTELY DELETE your data and will be UNRECOVERABLE!!!!!" & vbNewLine & vbNewLine & "ARE YOU SURE YOU WISH TO DO THIS?", "Confirm Data Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If RtnCode = Windows.Forms.DialogResult.No Then
                MessageBox.Show("Action Cancelled", "Delete Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            RtnCode = MessageBox.Show("WARNING!" & vbNewLine & vbNewLine & "ARE YOU ABSOLUTELY SURE YOU WANT TO DELETE ALL YOUR DATA?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If RtnCode = Windows.Forms.DialogResult.No Then
                MessageBox.Show("Action Cancelled", "Delete Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If Main.ServiceCodeVerified() = False Then
                MessageBox.Show("Action Cancelled", "Delete Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            ' Main.ClearDatabase gets no login from this form, so it works on whatever Main
            ' currently holds, not on unsaved edits.
            Dim rtnRslt As Boolean = Main.ClearDatabase()
            If rtnRslt = True Then
                MessageBox.Show("Database cleared sucessfully", "Database Cleared", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens frmNetworkTester with the host part of the server name, which is the text before the
    ''' first backslash, plus the port. "(local)" or this machine's name is swapped for its last
    ''' IPv4 address. For example, "(local)\INST" becomes "(local)", which is then replaced by that
    ''' address.
    ''' </summary>
    Private Sub btnTestNetwork_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestNetwork.Click
        Me.Cursor = Cursors.AppStarting
        Try
            Dim frmNet As New frmNetworkTester
            ' Normalizing the slashes also fires TextChanged and closes the gate.
            If txtDBServer.Text.Contains("/") = True Then txtDBServer.Text = txtDBServer.Text.Replace("/", "\")
            If txtDBServer.Text.Contains("\") = True Then
                frmNet.txtServerName.Text = txtDBServer.Text.Substring(0, txtDBServer.Text.IndexOf("\"))
            Else
                frmNet.txtServerName.Text = txtDBServer.Text
            End If
            If frmNet.txtServerName.Text.ToLower = "(local)" Or frmNet.txtServerName.Text.ToLower = Environment.MachineName.ToLower Then
                Try
                    Dim myHost As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
                    Dim i As Integer

                    For i = 0 To myHost.AddressList.Length - 1
                        If myHost.AddressList(i).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            frmNet.txtServerName.Text = myHost.AddressList(i).ToString()
                        End If
                    Next
                Catch

                End Try
            End If
            ' The port text is converted implicitly to the type of Value. Text that cannot
            ' convert, such as a blank box, throws into the Catch before the dialog opens.
            frmNet.txtServerPort.Value = txtDBPort.Text
            frmNet.ShowDialog(Me)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Asks Main.OpenFireWallPort to open two rules: UDP 1434 under the listener name, then the
    ''' port in the box. The second is tried only if the first succeeds. Any failure becomes an
    ''' exception that is shown in the Catch.
    ''' </summary>
    Private Sub btnOpenFirewallPort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenFirewallPort.Click
        Me.Cursor = Cursors.AppStarting
        Dim sName As String
        Try
            If txtDBServer.Text.Contains("/") = True Then txtDBServer.Text = txtDBServer.Text.Replace("/", "\")
            If txtDBServer.Text.Contains("\") = True Then
                sName = txtDBServer.Text.Substring(0, txtDBServer.Text.IndexOf("\"))
            Else
                sName = txtDBServer.Text
            End If
            If sName.ToLower = "(local)" Or sName.ToLower = Environment.MachineName.ToLower Then
                Try
                    Dim myHost As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
                    Dim i As Integer

                    For i = 0 To myHost.AddressList.Length - 1
                        If myHost.AddressList(i).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            sName = myHost.AddressList(i).ToString()
                        End If
                    Next
                Catch

                End Try
            End If
            If Main.OpenFireWallPort("Microsoft SQL Server Network Listener", 1434, Main.PortTypes.UDP) = True Then
            Else
                Throw New Exception("Unable to automatically open firewall port.")
            End If
            ' CInt rounds and throws on text that is not a number, so a blank port ends in the
            ' Catch. The port type is left to the default of OpenFireWallPort.
            If Main.OpenFireWallPort("Microsoft SQL Server (CYVINIA)", CInt(txtDBPort.Text)) = True Then
                MessageBox.Show("Firewall successfully opened on port: " & txtDBPort.Text, "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Throw New Exception("Unable to automatically open firewall port.")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' SetDBOptions hides this button in every branch. When clicked, a non-empty path from
    ''' Main.OpenFilePath replaces the server text and closes the gate.
    ''' </summary>
    Private Sub btnDBLocate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDBLocate.Click
        Try
            Dim vServerName As String = Main.OpenFilePath()
            If vServerName <> "" Then txtDBServer.Text = vServerName
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cboDataSources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDataSources.SelectedIndexChanged
        Try
            If cboDataSources.Text <> "" Then
                ' Copies the chosen source into the server box, which may be hidden. The server
                ' box is what tests and saves read, and the edit also closes the gate.
                txtDBServer.Text = cboDataSources.Text
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates servers lazily, only while the list holds exactly two entries. It then holds the
    ''' two fixed local entries plus every server found. If none are found the count is still two,
    ''' so the next drop-down enumerates again.
    ''' </summary>
    Private Sub txtDBServer_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDBServer.DropDown
        Try
            If txtDBServer.Items.Count = 2 Then
                Me.Cursor = Cursors.WaitCursor
                Dim vServers As ServerInstance() = EnumerateServers()
                txtDBServer.Items.Clear()
                txtDBServer.Items.Add("(local)\CyviNia")
                txtDBServer.Items.Add("(local)\MelvaLor")
                Dim i As Integer = 0
                For i = 0 To vServers.Length - 1
                    txtDBServer.Items.Add(vServers(i).Name)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Enables or disables the local database, choosing the direction from the button caption: a
    ''' caption containing "Enable" means enable. The caption is then rebuilt from the status Main
    ''' reports afterwards, not from the attempted change. A successful enable also copies the .sql
    ''' files, as Create Database does.
    ''' </summary>
    Private Sub btnChangeLocalDBState_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangeLocalDBState.Click
        Me.Cursor = Cursors.AppStarting
        Try
            Dim rDBState As Main.DBStatus = Main.DBStatus.Unknown
            Dim rStatus As String = ""
            If btnChangeLocalDBState.Text.Contains("Enable") Then
                rDBState = Main.DBStatus.Enabled
                rStatus = "ENABLED"
            Else
                rDBState = Main.DBStatus.Disabled
                rStatus = "DISABLED"
            End If
            If Main.ChangeLocalDatabaseStatus(rDBState) = True Then
                MessageBox.Show("Your local database is now " & rStatus & ".", "Database Status", MessageBoxButtons.OK, MessageBoxIcon.Information)
                If rDBState = Main.DBStatus.Enabled Then
                    Dim files As String() = IO.Directory.GetFiles(Main.ApplicationPath, "*.sql")
                    Dim i As Integer
                    For i = 0 To files.GetUpperBound(0)
                        If IO.File.Exists(IO.Path.Combine(Main.CommonDataPath, IO.Path.GetFileName(files(i)))) = False Then
                            IO.File.Copy(files(i), IO.Path.Combine(Main.CommonDataPath, IO.Path.GetFileName(files(i))))
                        End If
                    Next
                End If
            Else
                MessageBox.Show("Failed to set your local database to " & rStatus & ".", "Database Status", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            If Main.GetLocalDatabaseStatus = Main.DBStatus.Enabled Then
                btnChangeLocalDBState.Text = "Disable Local Database"
            Else
                btnChangeLocalDBState.Text = "Enable Local Database"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Handles all five option clicks and is also called from Load. Name, trusted-login and port
    ''' fields are disabled first, then the checked branch enables what it needs. User name and
    ''' password are enabled only in the SQL Server branches and are never disabled here, so other
    ''' branches keep their previous state. The caption of the local-database button is refreshed on
    ''' every run.
    ''' </summary>
    Private Sub SetDBOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDBv2000.Click, optDBv2008.Click, optDBOracle.Click, optDBMySQL.Click, optDBSQLite.Click
        Try
            txtDBName.Enabled = False
            lblDBName.Enabled = False
            chkUseTrusted.Enabled = False
            txtDBPort.Enabled = False
            lblDBPort.Enabled = False
            If optDBv2008.Checked = True Then
                btnAttachDB.Enabled = True
                btnCreateDatabase.Enabled = True
                btnClearDatabase.Enabled = True
                btnDBLocate.Visible = False
                lblDBServer.Text = "Server Name"
                cboDataSources.Visible = False
                txtDBServer.Visible = True
                txtDBName.Enabled = True
                lblDBName.Enabled = True
                txtDBUserName.Enabled = True
                lblDBUserName.Enabled = True
                txtDBPassword.Enabled = True
                lblDBPassword.Enabled = True
                chkUseTrusted.Enabled = True
                txtDBPort.Enabled = True
                lblDBPort.Enabled = True
                ' Tries registry locations in a fixed order: the plain instance key before the
                ' versioned one, the native view before Wow6432Node, and dynamic port before
                ' static port. The first non-empty value wins, and each value found is read twice.
                ' With none found, the port becomes "0".
                If Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\IPAll\", "TCPDynamicPorts")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL10_50.CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                Else
                    txtDBPort.Text = "0"
                End If
            ElseIf optDBv2000.Checked = True Then
                btnAttachDB.Enabled = True
                btnCreateDatabase.Enabled = True
                btnClearDatabase.Enabled = True
                btnDBLocate.Visible = False
                lblDBServer.Text = "Server Name"
                cboDataSources.Visible = False
                txtDBServer.Visible = True
                txtDBName.Enabled = True
                lblDBName.Enabled = True
                txtDBUserName.Enabled = True
                lblDBUserName.Enabled = True
                txtDBPassword.Enabled = True
                lblDBPassword.Enabled = True
                chkUseTrusted.Enabled = True
                txtDBPort.Enabled = True
                lblDBPort.Enabled = True
                ' The SQL2K branch reads only the static port, across two instance names in both
                ' key-naming forms, in the same first-non-empty order.
                If Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL$MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL$MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL$MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL$MELVALOR\MSSQLServer\SuperSocketNetLib\Tcp\", "TcpPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL$CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL$CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TCPPort")
                ElseIf Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL$CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TcpPort") <> "" Then
                    txtDBPort.Text = Main.GetRegValue(RegistryHive.LocalMachine, "SOFTWARE\Wow6432Node\Microsoft\Microsoft SQL Server\MSSQL$CYVINIA\MSSQLServer\SuperSocketNetLib\Tcp", "TcpPort")
                Else
                    txtDBPort.Text = "0"
                End If
            ElseIf optDBMySQL.Checked = True Then
                ' The port comes from the Port key of the mysqld section of a fixed my.ini path,
                ' with "3306" passed as the fallback value.
                Dim mIniAccess As New TCINIAccess.TCINIAccess
                mIniAccess.INIPath = "%Program Files%\MySql\MySQL Server 5.1\my.ini"
                txtDBPort.Text = mIniAccess.ReadINI(mIniAccess.INIPath, "mysqld", "Port", "3306")
                btnAttachDB.Enabled = False
                btnCreateDatabase.Enabled = False
                btnClearDatabase.Enabled = True
                btnDBLocate.Visible = False
                lblDBServer.Text = "Data Source Name"
                Main.SetComboBox(cboDataSources, txtDBServer.Text)
                ' The list is moved onto the server box's position so it takes its place. It is
                ' shown only when at least one ODBC source was found; otherwise the free-text
                ' server box stays visible.
                cboDataSources.Location = txtDBServer.Location
                If cboDataSources.Items.Count > 0 Then
                    cboDataSources.Visible = True
                    txtDBServer.Visible = False
                End If
            ElseIf optDBSQLite.Checked = True Then
                txtDBPort.Text = "0"
                btnAttachDB.Enabled = False
                btnCreateDatabase.Enabled = False
                btnClearDatabase.Enabled = True
                btnDBLocate.Visible = False
                lblDBServer.Text = "Data Source Name"
                Main.SetComboBox(cboDataSources, txtDBServer.Text)
                If cboDataSources.Items.Count > 0 Then
                    cboDataSources.Visible = True
                    txtDBServer.Visible = False
                End If
                cboDataSources.Location = txtDBServer.Location
            Else
                ' Reached for Oracle and when nothing is checked. All three database buttons are
                ' disabled here.
                txtDBPort.Text = "0"
                btnAttachDB.Enabled = False
                btnCreateDatabase.Enabled = False
                btnClearDatabase.Enabled = False
                btnDBLocate.Visible = False
                lblDBServer.Text = "Data Source Name"
                Main.SetComboBox(cboDataSources, txtDBServer.Text)
                If cboDataSources.Items.Count > 0 Then
                    cboDataSources.Visible = True
                    txtDBServer.Visible = False
                End If
                cboDataSources.Location = txtDBServer.Location
            End If
            ' Main reports the local status, so the caption always offers the opposite action.
            If Main.GetLocalDatabaseStatus = Main.DBStatus.Enabled Then
                btnChangeLocalDBState.Text = "Disable Local Database"
            Else
                btnChangeLocalDBState.Text = "Enable Local Database"
            End If
        Catch ex As Exception
            ' If any step fails, such as a registry or INI read, the port is reset to "0" before
            ' the error is shown.
            txtDBPort.Text = "0"
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
