' Runs one of three network checks against the server named in txtServerName, chosen by option
' buttons, and appends a succeeded or failed line to txtResults so earlier results stay visible.
Imports System.Net.Sockets

Public Class frmNetworkTester
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Me.Cursor = Cursors.AppStarting
        Dim myClient As TcpClient = Nothing
        Try
            If optPing.Checked Then
                If My.Computer.Network.Ping(txtServerName.Text) Then
                    txtResults.Text &= "Ping test results for " & txtServerName.Text & " succeeded." & ControlChars.CrLf
                Else
                    txtResults.Text &= "Ping test results for " & txtServerName.Text & " failed." & ControlChars.CrLf
                End If
            ElseIf optFirewall.Checked Then
                ' A port of zero is rejected with a message before any connection is tried.
                If txtServerPort.Value <> 0 Then
                    Try
                        myClient = New TcpClient()
                        ' Success means a TCP connection to that port could be opened, so whatever
                        ' is listening there passed the firewall.
                        myClient.Connect(txtServerName.Text, txtServerPort.Value)
                        If myClient.Connected Then
                            txtResults.Text &= "Firewall test results for " & txtServerName.Text & " at port " & txtServerPort.Text & " succeeded." & ControlChars.CrLf
                        Else
                            txtResults.Text &= "Firewall test results for " & txtServerName.Text & " at port " & txtServerPort.Text & " failed." & ControlChars.CrLf
                        End If
                    Catch ex As Exception ' If we got an exception it's fair to assume that we didn't connect to the server
                        txtResults.Text &= "Firewall test results for " & txtServerName.Text & " at port " & txtServerPort.Text & " failed." & ControlChars.CrLf
                    Finally
                        ' Closing here releases the socket whether the connect worked or threw;
                        ' myClient is only Nothing if the constructor failed.
                        If Not myClient Is Nothing Then myClient.Close()
                    End Try
                Else
                    MessageBox.Show("You must select a valid server port to test the firewall connection.", "Network Test", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            ElseIf optFirewallException.Checked Then
                ' The port check is handed to Main.VerifyFirewallPort with a fixed rule name, and
                ' its boolean picks the message.
                If Main.VerifyFirewallPort(txtServerName.Text, "Microsoft SQL Server", txtServerPort.Value) Then
                    txtResults.Text &= "Firewall Exception test results for " & txtServerName.Text & " at port " & txtServerPort.Text & " succeeded." & ControlChars.CrLf
                Else
                    txtResults.Text &= "Firewall Exception test results for " & txtServerName.Text & " at port " & txtServerPort.Text & " failed." & ControlChars.CrLf
                End If
            End If
        Catch ex As Exception
            ' This handler catches failures from the ping and exception tests and shows the full
            ' exception text.
            MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
    End Sub
End Class
