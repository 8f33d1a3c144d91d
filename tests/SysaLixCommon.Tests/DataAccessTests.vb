Imports System.Data.SqlClient

' Runs against the SQL Server stand-in (stubs/SqlServer) that run-tests.sh starts on 127.0.0.1 at
' the port in SYSALIX_SQL_PORT; its database lives as long as it runs, so each test has its own table.
Public Class DataAccessTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own name. "N" gives 32 hex
    ''' digits without hyphens, and the leading "t" makes the name start with a letter.
    ''' </summary>
    Private ReadOnly table As String = "t" & Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' Points the Shared connection string at the test server for one test body, and restores it in
    ''' Finally even when the body throws.
    ''' </summary>
    Private Shared Sub OnServer(test As Action(Of SysaLix.DataAccess, String))
        Dim saved As String = SysaLix.DataAccess.OCH_CONNECTION_STRING
        ' The string holds host and port with fixed credentials; if SYSALIX_SQL_PORT is unset, the
        ' port part is empty.
        Dim connection As String = "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SYSALIX_SQL_PORT") & ";User ID=test;Password=test"
        SysaLix.DataAccess.OCH_CONNECTION_STRING = connection
        Try
            ' The DataAccess object is made after the swap. The same connection text is handed to
            ' the body so it can build SqlConnection objects.
            test(New SysaLix.DataAccess(), connection)
        Finally
            SysaLix.DataAccess.OCH_CONNECTION_STRING = saved
        End Try
    End Sub

    <Fact>
    Public Sub CreatesFillsAndReadsBackATable()
        OnServer(Sub(data, connection)
                     ' CreateMySqlCommand runs on a connection the caller makes, and returns "" on
                     ' success rather than a count or a result.
                     Assert.Equal("", data.CreateMySqlCommand("CREATE TABLE " & table & " (id INTEGER, name TEXT, price REAL)", New SqlConnection(connection)))
                     Assert.Equal("", data.CreateMySqlCommand("INSERT INTO " & table & " VALUES (1, 'one', 1.5), (2, NULL, 2)", New SqlConnection(connection)))
                     Dim completed As Boolean = False
                     ' The handler is subscribed before the query, so it sees the success flag
                     ' that CreateMyDataSet raises.
                     AddHandler data.ConnectionCompleted, Sub(success) completed = success
                     Dim errorString As String = Nothing
                     Dim result As DataSet = data.CreateMyDataSet("SELECT id, name, price FROM " & table & " ORDER BY id", "Items", errorString)
                     ' On success the ByRef error stays Nothing, not "".
                     Assert.Null(errorString)
                     Assert.True(completed)
                     Dim rows As DataRowCollection = result.Tables("Items").Rows
                     Assert.Equal(2, rows.Count)
                     ' The INTEGER column comes back as Long and REAL as Double, so the literal 2
                     ' in row two reads as 2.0, and NULL reads as DBNull.Value. ItemArray equality
                     ' checks these types.
                     Assert.Equal(New Object() {1L, "one", 1.5}, rows(0).ItemArray)
                     Assert.Equal(New Object() {2L, DBNull.Value, 2.0}, rows(1).ItemArray)
                 End Sub)
    End Sub

    <Fact>
    Public Sub RefusesEmptyQueriesAndReportsSqlErrors()
        OnServer(Sub(data, connection)
                     Dim completed As Boolean = False
                     ' The handler sets True on any raise, whatever the flag, so the final check
                     ' proves the event is raised for neither failure.
                     AddHandler data.ConnectionCompleted, Sub(success) completed = True
                     Dim errorString As String = Nothing
                     ' An empty query is rejected before any connection is made, with this fixed
                     ' text.
                     Assert.Null(data.CreateMyDataSet("", "Items", errorString))
                     Assert.Equal("CreateMyDataSet : bad input data.", errorString)
                     Assert.Null(data.CreateMyDataSet("SELECT * FROM " & table, "Items", errorString))
                     ' The prefix has two spaces after "in", unlike the single space in
                     ' CreateMySqlCommand's message.
                     Assert.StartsWith("Error in  CreateMyDataSet", errorString)
                     Assert.Contains("no such table: " & table, errorString)
                     Assert.False(completed)
                     Dim same As New SqlConnection(connection)
                     ' SQL errors come back as text, not as exceptions.
                     Dim commandError As String = data.CreateMySqlCommand("SELEC 1", same)
                     Assert.StartsWith("Error in CreateMySqlCommand", commandError)
                     Assert.Contains("near ""SELEC"": syntax error", commandError)
                     ' The failed command closed the connection, so it opens again.
                     Assert.Equal("", data.CreateMySqlCommand("SELECT 1", same))
                 End Sub)
    End Sub
End Class
