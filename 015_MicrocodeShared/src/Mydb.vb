Imports System.Data.SqlClient

''' <summary>
''' Holds one SQL Server connection. New() takes the store's connection string from the
''' program's Setup.Ini, section [Mydb], key ConnectionString.
''' </summary>
Public Class Mydb
    Implements IDisposable
    Private ReadOnly _ConnectionString As String
    Private ReadOnly _Connection As SqlConnection

    Public Sub New()
        Me.New(MicrocodeStrIoClass.GetS.RIni(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Setup.Ini", "Mydb", "ConnectionString", ""))
    End Sub

    Public Sub New(ByVal sConnectionString As String)
        _ConnectionString = sConnectionString
        _Connection = New SqlConnection(sConnectionString)
    End Sub

    Public ReadOnly Property Connection As SqlConnection
        Get
            Return _Connection
        End Get
    End Property

    ''' <summary>The string as given (an open SqlConnection no longer shows the password).</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
    End Property

    ''' <summary>Opens the connection unless it is open already.</summary>
    Public Sub OpenDBConnection()
        If _Connection.State = ConnectionState.Broken Then _Connection.Close()
        If _Connection.State = ConnectionState.Closed Then _Connection.Open()
    End Sub

    Public Sub CloseDBConnection()
        If _Connection.State <> ConnectionState.Closed Then _Connection.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Connection.Dispose()
    End Sub
End Class
