' Persists connection settings and a document path as named values under the path returned by
' RegPath, through read and write helpers inherited from RegAccessLocalMachine. Each property
' reads with ReadString or ReadBool and writes with Write, both keyed by the same value name, so
' renaming one side alone stops a setting from round-tripping. The properties implement the
' CR.Connections connection-data interface, so that interface's server, database, credential and
' authentication members come from these values.
Imports System.Data.OleDb
Imports CR.Reg
Public Class NMRegistry
    Inherits RegAccessLocalMachine
    Implements CR.Connections.IConnectionDataIndexandSQLSVName

    Protected Overrides ReadOnly Property RegPath() As String
        Get
            ' VB string literals have no escape sequences, so this path keeps the doubled
            ' backslashes exactly as written.
            Return "SOFTWARE\\NotifyMe\\"
        End Get
    End Property

    Public Property DocumentPath() As String
        Get
            Return ReadString("", "DocumentPath")
        End Get
        Set(ByVal value As String)
            Write(value, "DocumentPath")
        End Set
    End Property


    Public Property SQLServiceName() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.SQLServiceName
        Set(ByVal value As String)
            Write(value, "SQLServiceName")
        End Set
        Get
            ' The first ReadString argument here is a service name, as Database passes a database
            ' name at its read.
            Return ReadString("MSSQL$SQLEXPRESS", "SQLServiceName")
        End Get
    End Property

    Public Property Index() As Integer Implements CR.Connections.IConnectionDataIndexandSQLSVName.Index
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property Password() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.Password
        Get
            Return ReadString("", "Password")
        End Get
        Set(ByVal value As String)
            Write(value, "Password")
        End Set
    End Property

    Public Property User_Id() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.User_Id
        Get
            Return ReadString("", "User_Id")
        End Get
        Set(ByVal value As String)
            Write(value, "User_Id")
        End Set
    End Property

    Public Property ServerName() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.ServerName
        Get
            Return ReadString("", "ServerName")
        End Get
        Set(ByVal value As String)
            Write(value, "ServerName")
        End Set
    End Property

    Public Property Database() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.Database
        Get
            Return ReadString("MaxPolling", "Database")
        End Get
        Set(ByVal value As String)
            Write(value, "Database")
        End Set
    End Property

    Public Property DSN() As String Implements CR.Connections.IConnectionDataIndexandSQLSVName.DSN
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property UseWindowsAuthentication() As Boolean Implements CR.Connections.IConnectionDataIndexandSQLSVName.UseWindowsAuthentication
        Get
            Return ReadBool(False, "UseWindowsAuthentication")
        End Get
        Set(ByVal value As Boolean)
            ' Passes a Boolean to Write, so the inherited helper must accept more than strings.
            Write(value, "UseWindowsAuthentication")
        End Set
    End Property
End Class
