' Declares a SQL service that opens a new connection or wraps an existing SqlConnection in an
' IConOpen result, which carries the connection and a success flag, and runs commands for tables,
' scalars or no result.
Imports System.Data.SqlClient
Imports CR.DBUtils

Namespace ObjectBased
Public Interface IBPSQLService
  Function Openexisting(sqlCon As SqlConnection) As IConOpen
  Function OpenConnection() As IConOpen
  Function GetDataTable(cmd As SqlCommand, Optional con As SqlConnection = Nothing) As DataTable
  Function ExecuteScalar(cmd As SqlCommand) As Object
  Sub ExecuteCommand(cmd As SqlCommand)
End Interface

Public Interface IConOpen
  Property con As SqlConnection
  Property ConnectedOk As Boolean
End Interface
End Namespace
