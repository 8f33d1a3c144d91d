' Runs SQL against SQL Server through ADO.NET. CreateMyDataSet fills a DataSet from a query using
' the shared OCH_CONNECTION_STRING, and CreateMySqlCommand executes a non-query on a connection
' the caller passes in. Both report failure through a string instead of throwing: CreateMyDataSet
' through its ByRef errorString, CreateMySqlCommand through its return value.
Imports SysaLix.Common
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports SysaLix.Common.Logger

Namespace Global.SysaLix

    Public Class DataAccess
        Private sdaTable As SqlDataAdapter
        ''' <summary>
        ''' Shared by every instance and read on each CreateMyDataSet call, so it must be set before
        ''' the first call.
        ''' </summary>
        Public Shared OCH_CONNECTION_STRING As String
        ''' <summary>
        ''' Kept per instance: once a fill has succeeded, later calls on that instance stop raising
        ''' the Connecting status event.
        ''' </summary>
        Protected DidPreviouslyConnect As Boolean = False

        Public Event ConnectionStatusChange(ByVal status As String)
        Public Event ConnectionCompleted(ByVal success As Boolean)

        Public Function CreateMyDataSet(ByVal sqlSring As String, ByVal table As String, ByRef errorString As String) As DataSet

            If sqlSring Is Nothing OrElse table Is Nothing OrElse sqlSring = "" OrElse table = "" Then
                errorString = "CreateMyDataSet : bad input data."
                Return Nothing
            End If

            Dim dsData As DataSet = Nothing
            If Not DidPreviouslyConnect Then
                RaiseEvent ConnectionStatusChange("Connecting to SQL Server")
            End If

            Dim retry As Boolean = True
            ' The loop body runs once: success sets retry to False, and any exception leaves the
            ' function through Exit Function.
            While retry

                Try

                    Dim connection As SqlConnection = New SqlConnection(OCH_CONNECTION_STRING)
                    Dim command As SqlCommand = New SqlCommand(sqlSring, connection)
                    sdaTable = New SqlDataAdapter(command)
                    ' Fill opens the connection itself when it starts closed and closes it again
                    ' afterwards, so no explicit Open is needed.
                    dsData = New DataSet

                    If table.Length = 0 Then
                        sdaTable.Fill(dsData)
                    Else
                        sdaTable.Fill(dsData, table)
                    End If

                    retry = False
                    DidPreviouslyConnect = True
                    CreateMyDataSet = Nothing
                    retry = False

                    connection.Close()

                Catch ex As Exception
                    ' On failure, errorString gets the query, the table and the error details,
                    ' Nothing is returned and ConnectionCompleted is not raised. On success
                    ' errorString is left untouched, so callers should test the returned DataSet.
                    Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                    errorString = "Error in  " & methodName & " " & vbCrLf & "details : sqlString  = " & sqlSring.ToString & vbCrLf & "table = " & table.ToString & vbCrLf & FixIt.ErrorDetails(ex)
                    CreateMyDataSet = Nothing
                    Exit Function
                End Try
            End While

            RaiseEvent ConnectionCompleted(True)
            Return dsData

        End Function

        ''' <summary>
        ''' Opens the given connection, runs the query as a non-query, and returns an empty string
        ''' on success or error text otherwise. The connection must be closed on entry, since
        ''' opening an already open SqlConnection throws, and the Finally block closes it in every
        ''' case.
        ''' </summary>
        Public Function CreateMySqlCommand(ByVal sqlQuery As String, ByVal connection As SqlConnection) As String
            Try
                Dim command As SqlCommand = New SqlCommand(sqlQuery, connection)
                command.Connection.Open()
                command.ExecuteNonQuery()
                command.Connection.Close()
                connection.Close()

                Return ""
            Catch ex As Exception
                Return "Error in CreateMySqlCommand" & vbCrLf & _
                        "details :" & vbCrLf & _
                        "sqlQuery = " & sqlQuery.ToString & vbCrLf & "сonnectionString = " & connection.ToString & vbCrLf & vbCrLf & vbCrLf & FixIt.ErrorDetails(ex)
            Finally
                connection.Close()
            End Try
        End Function

    End Class

End Namespace
