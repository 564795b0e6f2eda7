' Stand-in for the OdbcDotNet library's OdbcDataSourceManager, which no package registry serves.
' It lists the data sources that the ODBC driver manager knows (SQLDataSources in odbc32, which
' Mono maps to unixODBC), as a SortedList of data source name to driver.
Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.Text

Namespace OdbcDotNet

    Public Class OdbcDataSourceManager
        Private Const SQL_HANDLE_ENV As Short = 1
        Private Const SQL_ATTR_ODBC_VERSION As Integer = 200
        Private Const SQL_OV_ODBC3 As Integer = 3
        Private Const SQL_FETCH_NEXT As UShort = 1
        Private Const SQL_FETCH_FIRST As UShort = 2

        <DllImport("odbc32.dll")>
        Private Shared Function SQLAllocHandle(ByVal HandleType As Short, ByVal InputHandle As IntPtr, ByRef OutputHandle As IntPtr) As Short
        End Function

        <DllImport("odbc32.dll")>
        Private Shared Function SQLSetEnvAttr(ByVal EnvironmentHandle As IntPtr, ByVal Attribute As Integer, ByVal Value As IntPtr, ByVal StringLength As Integer) As Short
        End Function

        <DllImport("odbc32.dll", CharSet:=CharSet.Ansi)>
        Private Shared Function SQLDataSources(ByVal EnvironmentHandle As IntPtr, ByVal Direction As UShort, ByVal ServerName As StringBuilder, ByVal BufferLength1 As Short, ByRef NameLength1 As Short, ByVal Description As StringBuilder, ByVal BufferLength2 As Short, ByRef NameLength2 As Short) As Short
        End Function

        <DllImport("odbc32.dll")>
        Private Shared Function SQLFreeHandle(ByVal HandleType As Short, ByVal Handle As IntPtr) As Short
        End Function

        Public Function GetAllDataSourceNames() As SortedList
            Dim names As New SortedList
            Dim env As IntPtr = IntPtr.Zero
            If SQLAllocHandle(SQL_HANDLE_ENV, IntPtr.Zero, env) <> 0 Then
                Throw New InvalidOperationException("The ODBC driver manager could not be opened.")
            End If
            Try
                SQLSetEnvAttr(env, SQL_ATTR_ODBC_VERSION, New IntPtr(SQL_OV_ODBC3), 0)
                Dim name As New StringBuilder(256)
                Dim driver As New StringBuilder(256)
                Dim nameLength, driverLength As Short
                Dim direction As UShort = SQL_FETCH_FIRST
                Do
                    Dim rc As Short = SQLDataSources(env, direction, name, CShort(name.Capacity), nameLength, driver, CShort(driver.Capacity), driverLength)
                    ' SQL_SUCCESS (0) and SQL_SUCCESS_WITH_INFO (1) return a source; SQL_NO_DATA (100) ends the list.
                    If rc <> 0 AndAlso rc <> 1 Then Exit Do
                    names(name.ToString) = driver.ToString
                    direction = SQL_FETCH_NEXT
                Loop
            Finally
                SQLFreeHandle(SQL_HANDLE_ENV, env)
            End Try
            Return names
        End Function
    End Class

End Namespace
