Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.SqlClient

Namespace Global.TCData

    ''' <summary>
    ''' The data layer: SqlClient for the SQL Server types, ODBC data sources for the others.
    ''' </summary>
    Public Class TCDataHelper

        Public Structure eLoginInfo
            Public Server As String
            Public Database As String
            Public UserName As String
            Public Password As String
            Public UseTrustedConnection As Boolean
            Public DatabaseType As eDataBaseType
            Public ServerPort As Integer
            Public ConnectionString As String
            Public UseDSN As Boolean
        End Structure

        ' The numbers are those of Main.DataBaseType, which is assigned to DatabaseType by value.
        Public Enum eDataBaseType
            SQL2K = 1
            SQL2005 = 2
            ORACLE = 4
            MYSQL = 5
            SQL2008 = 7
            SQLITE = 8
        End Enum

        ''' <summary>
        ''' The error of the last failed call, kept for the caller to throw.
        ''' </summary>
        Public Class DataError
            Private mException As Exception

            Public Sub New(ByVal ex As Exception)
                mException = ex
            End Sub

            Public Function GetException() As Exception
                Return mException
            End Function
        End Class

        Public Property LoginInfo As eLoginInfo
        Public Property LastDataError As DataError

        Private Function Factory() As DbProviderFactory
            Select Case LoginInfo.DatabaseType
                Case eDataBaseType.SQL2K, eDataBaseType.SQL2005, eDataBaseType.SQL2008
                    Return SqlClientFactory.Instance
                Case Else
                    Return OdbcFactory.Instance
            End Select
        End Function

        ''' <summary>
        ''' The custom connection string when one is set; otherwise a SqlClient string for the SQL
        ''' Server types and an ODBC data source string for the others.
        ''' </summary>
        Public Function GetConnectionString() As String
            Dim info As eLoginInfo = LoginInfo
            If info.ConnectionString <> "" Then Return info.ConnectionString
            Select Case info.DatabaseType
                Case eDataBaseType.SQL2K, eDataBaseType.SQL2005, eDataBaseType.SQL2008
                    Dim sql As New SqlConnectionStringBuilder
                    sql.DataSource = info.Server & If(info.ServerPort <> 0, "," & info.ServerPort, "")
                    sql.InitialCatalog = info.Database
                    If info.UseTrustedConnection Then
                        sql.IntegratedSecurity = True
                    Else
                        sql.UserID = info.UserName
                        sql.Password = info.Password
                    End If
                    Return sql.ConnectionString
                Case Else
                    Dim odbc As New OdbcConnectionStringBuilder
                    odbc.Dsn = info.Server
                    If info.DatabaseType = eDataBaseType.MYSQL Then odbc("Database") = info.Database
                    ' A blank user keeps the one that the data source names.
                    If info.UserName <> "" Then
                        odbc("UID") = info.UserName
                        odbc("PWD") = info.Password
                    End If
                    If info.ServerPort <> 0 Then odbc("Port") = info.ServerPort
                    Return odbc.ConnectionString
            End Select
        End Function

        Private Function OpenConnection(ByVal ConnectionString As String) As DbConnection
            Dim cn As DbConnection = Factory.CreateConnection
            cn.ConnectionString = ConnectionString
            cn.Open()
            Return cn
        End Function

        Public Function TestConnection() As Boolean
            Try
                OpenConnection(GetConnectionString).Close()
                Return True
            Catch ex As Exception
                LastDataError = New DataError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs the query and returns its result sets. A failure reaches the caller as the
        ''' provider's exception.
        ''' </summary>
        Public Function ExecuteDataset(ByVal ConnectionString As String, ByVal SQL As String) As DataSet
            Dim ds As New DataSet
            Using cn As DbConnection = OpenConnection(ConnectionString)
                Dim da As DbDataAdapter = Factory.CreateDataAdapter
                da.SelectCommand = cn.CreateCommand
                da.SelectCommand.CommandText = SQL
                da.Fill(ds)
            End Using
            Return ds
        End Function

        ''' <summary>
        ''' Runs the statement; False on failure, with the error kept in LastDataError.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal ConnectionString As String, ByVal SQL As String) As Boolean
            Try
                Using cn As DbConnection = OpenConnection(ConnectionString)
                    Dim cmd As DbCommand = cn.CreateCommand
                    cmd.CommandText = SQL
                    cmd.ExecuteNonQuery()
                End Using
                Return True
            Catch ex As Exception
                LastDataError = New DataError(ex)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' The SQL Server instances that answer on the network.
    ''' </summary>
    Public Module SqlServer

        Public Class ServerInstance
            Public Name As String
        End Class

        ''' <summary>
        ''' Broadcasts the SQL Server Browser's request for all instances (0x02) to UDP 1434 and
        ''' names each instance in the answers that arrive within two seconds server\instance.
        ''' No answer gives an empty array.
        ''' </summary>
        Public Function EnumerateServers() As ServerInstance()
            Dim servers As New List(Of ServerInstance)
            Using udp As New Net.Sockets.UdpClient
                udp.EnableBroadcast = True
                udp.Send({CByte(2)}, 1, New Net.IPEndPoint(Net.IPAddress.Broadcast, 1434))
                Dim wait As Stopwatch = Stopwatch.StartNew
                Do While wait.ElapsedMilliseconds < 2000 AndAlso udp.Client.Poll(CInt(Math.Max(0, 2000 - wait.ElapsedMilliseconds)) * 1000, Net.Sockets.SelectMode.SelectRead)
                    Dim from As Net.IPEndPoint = Nothing
                    Dim answer As Byte() = udp.Receive(from)
                    ' 0x05, the length of the records, then "ServerName;X;InstanceName;Y;...;;" for each.
                    If answer(0) <> 5 Then Continue Do
                    Dim records As String = Text.Encoding.ASCII.GetString(answer, 3, BitConverter.ToUInt16(answer, 1))
                    For Each record As String In records.Split({";;"}, StringSplitOptions.RemoveEmptyEntries)
                        Dim fields As String() = record.Split(";"c)
                        Dim server As New ServerInstance
                        server.Name = fields(1) & "\" & fields(3)
                        servers.Add(server)
                    Next
                Loop
            End Using
            Return servers.ToArray
        End Function

    End Module

End Namespace
