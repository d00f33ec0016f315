' The running site for the tests: a copy of site/ with a fresh database made from the shipped schema,
' started by start.sh on a free loopback port and stopped after the tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test class in the "site" collection shares one Site instance, which xUnit creates before
''' the first test and disposes after the last.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Four levels up from the test binary's folder, which is where site/ and start.sh sit.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Public ReadOnly Address As String

    Public Sub New()
        ' Binding to port 0 makes the OS pick a free loopback port. Stopping the listener releases
        ' that port so start.sh can bind it.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' Folder does not exist yet, so cp -r creates it as the copy of site/.
        Run("cp", "-r", Path.Combine(Root, "site"), Folder)
        ' Removes any database copied over from site/, so the site runs on a fresh one.
        File.Delete(Database)
        ' start.sh prints the login URL. Trim drops its trailing newline before the assertion
        ' compares it.
        Address = Run(Path.Combine(Root, "start.sh"), Port.ToString(), Folder).Trim()
        Assert.Equal("http://127.0.0.1:" & Port & "/login.aspx", Address)
        Address = Address.Replace("login.aspx", "")
    End Sub

    Public ReadOnly Property Database() As String
        Get
            Return Path.Combine(Folder, "App_Data", "cyvelix.mdb")
        End Get
    End Property

    ' Runs one statement on the site's database, values bound to its ? marks in order.
    Public Function Sql(ByVal statement As String, ByVal ParamArray values As Object()) As DataTable
        Using connection As New SqliteConnection("Data Source=" & Database)
            connection.Open()
            Using command As New SqliteCommand(statement, connection)
                For Each value As Object In values
                    ' The parameters have no names, so they bind to the ? marks by position.
                    command.Parameters.Add(New SqliteParameter() With {.Value = value})
                Next
                Dim table As New DataTable()
                ' For an INSERT the reader has no rows, so the returned table is empty.
                table.Load(command.ExecuteReader())
                Return table
            End Using
        End Using
    End Function

    ' Adds a record with these column values; returns its documentation_no.
    Public Function AddRecord(ByVal ParamArray columnsAndValues As String()) As Long
        Dim columns As New List(Of String)
        Dim values As New List(Of Object)
        ' The arguments alternate column name and value. ("title","A","owner","B") gives columns
        ' title, owner and values A, B. An odd count throws at i + 1.
        For i As Integer = 0 To columnsAndValues.Length - 1 Step 2
            columns.Add(columnsAndValues(i))
            values.Add(columnsAndValues(i + 1))
        Next
        Sql("INSERT INTO svc_system_documentation (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", columns.Select(Function(c) "?")) & ")", values.ToArray())
        Return CLng(Sql("SELECT max(documentation_no) FROM svc_system_documentation").Rows(0)(0))
    End Function

    ' A browser signed in as a new user (the password stored as Login hashes it).
    Public Function SignIn() As Browser
        ' A random name of "user" plus 8 hex digits, so repeated sign-ins do not collide.
        Dim user As String = "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
        AddUser(user, "secret")
        Dim browser As New Browser(Me)
        Dim login As Page = browser.Get("login.aspx")
        ' The test counts a 302 redirect from the login button as a successful sign-in.
        Assert.Equal(HttpStatusCode.Found, browser.Click(login, "btnLogin", "txtUserName", user, "txtPassword", "secret").Status)
        Return browser
    End Function

    Public Sub AddUser(ByVal name As String, ByVal password As String)
        ' Stores the MD5 of the UTF-8 password as 32 uppercase hex digits. BitConverter gives
        ' "AB-CD-…", and the dashes are removed.
        Dim hash As Byte() = Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(password))
        Sql("INSERT INTO svc_users_and_roles (username, userpassword) VALUES (?, ?)", name, BitConverter.ToString(hash).Replace("-", ""))
    End Sub

    Public Shared Function Run(ByVal fileName As String, ByVal ParamArray args As String()) As String
        ' Each argument is wrapped in double quotes, so a path with spaces stays one argument.
        Dim info As New ProcessStartInfo(fileName, String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using process As Process = Diagnostics.Process.Start(info)
            ' Output is read to the end before waiting, so a full stdout pipe cannot block the
            ' child process.
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the site on this port first, then deletes the copied folder with its database.
        Run(Path.Combine(Root, "start.sh"), "stop", Port.ToString())
        Directory.Delete(Folder, True)
    End Sub
End Class
