' Stand-in for System.Data.OleDb: Mono leaves OleDb unimplemented and the Jet engine can't be had here.
' Compiled into each page part; it hands the work on to SQLite through Mono.Data.Sqlite. A Jet
' "Data Source" opens the file of the same name in the site's App_Data folder.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Connection = New SqliteConnection(SqliteConnectionString(connectionString))
        End Sub

        Private Shared Function SqliteConnectionString(ByVal jetConnectionString As String) As String
            Dim builder As New DbConnectionStringBuilder()
            Dim source As Object = Nothing
            builder.ConnectionString = jetConnectionString
            If Not builder.TryGetValue("Data Source", source) Then Return ""
            Dim fileName As String = Path.GetFileName(CStr(source).Replace("\"c, "/"c))
            Return "Data Source=" & Path.Combine(System.Web.HttpRuntime.AppDomainAppPath, "App_Data", fileName)
        End Function
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Command As SqliteCommand

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            Command = New SqliteCommand(cmdText, connection.Connection)
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Friend ReadOnly Adapter As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Adapter = New SqliteDataAdapter(selectCommandText, selectConnection.Connection)
        End Sub

        Public ReadOnly Property SelectCommand() As SqliteCommand
            Get
                Return Adapter.SelectCommand
            End Get
        End Property

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return OneLineErrors(Function() Adapter.Fill(dataSet, srcTable))
        End Function

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return OneLineErrors(Function() Adapter.Fill(dataSet))
        End Function

        Public Function Update(ByVal dataSet As DataSet) As Integer
            Return OneLineErrors(Function() Adapter.Update(dataSet))
        End Function

        ' Jet's messages are one line, and the pages put them into a script's quoted string; SQLite's
        ' break after "SQLite error".
        Private Shared Function OneLineErrors(ByVal work As Func(Of Integer)) As Integer
            Try
                Return work()
            Catch ex As SqliteException
                Throw New DataException(ex.Message.Replace(vbCrLf, " ").Replace(vbLf, " "), ex)
            End Try
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Friend ReadOnly Builder As SqliteCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Builder = New SqliteCommandBuilder(adapter.Adapter)
        End Sub
    End Class

End Namespace
