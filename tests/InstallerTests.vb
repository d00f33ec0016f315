' Runs the built installer under mono in a scratch folder, stubs/ first on PATH. Under Mono the installer's
' C:\... paths are names of files and folders in the current folder.
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' Lists the six files the installer moves; tests pass Take(5) to leave out the last one,
    ''' validation_error.gif.
    ''' </summary>
    Private Shared ReadOnly Sources As String() = {"powered_by.gif", "tellador_logo_200x55.gif", "installation_web.config", "installationstart.aspx", "installationcomplete.aspx", "validation_error.gif"}
    ''' <summary>
    ''' On Mono a backslash is no path separator, so this whole Windows path is a single name inside
    ''' the scratch folder.
    ''' </summary>
    Private Const Installation As String = "C:\inetpub\wwwroot\bizwizards\installation"
    ''' <summary>
    ''' Ends with a Tab, so it prefixes a metabase line of the form path, Tab, property, Tab, value.
    ''' </summary>
    Private Const VirtualDirectory As String = "IIS://localhost/W3SVC/1/Root/installation" & vbTab
    ''' <summary>
    ''' A fresh folder for each test instance, so runs don't see each other's files or metabase.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "installer-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly metabase As String = Path.Combine(folder, "metabase.txt")

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Private Sub AddSources(ByVal names As IEnumerable(Of String))
        For Each name As String In names
            File.WriteAllText(Path.Combine(folder, "C:\bizwizards\" & name), "new " & name)
        Next
    End Sub

    Private Function Target(ByVal source As String) As String
        ' installation_web.config is installed under the name web.config; the other files keep
        ' their names.
        Return Path.Combine(folder, Installation & "\" & If(source = "installation_web.config", "web.config", source))
    End Function

    ' Runs the installer; returns its exit code and what it and the browser stand-in printed.
    Private Function Install(ByRef output As String) As Integer
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Site.Root, "src/MainApp/bin/Debug/net48/MainApp.exe") & """")
        info.UseShellExecute = False
        info.WorkingDirectory = folder
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("PATH") = Path.Combine(Site.Root, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH")
        Using installer As Process = Process.Start(info)
            ' Standard error is read in the background while standard output is read to its end.
            ' Reading them one after the other could hang once the unread pipe fills.
            Dim errors As Threading.Tasks.Task(Of String) = installer.StandardError.ReadToEndAsync()
            output = installer.StandardOutput.ReadToEnd() & errors.Result
            installer.WaitForExit()
            Return installer.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub FreshInstallMovesTheFilesAddsTheVirtualDirectoryAndOpensTheBrowser()
        AddSources(Sources)
        Dim output As String = Nothing
        Assert.Equal(0, Install(output))
        For Each source As String In Sources
            Assert.Equal("new " & source, File.ReadAllText(Target(source)))
            Assert.False(File.Exists(Path.Combine(folder, "C:\bizwizards\" & source)))
        Next
        Dim stored As String() = File.ReadAllLines(metabase)
        For Each propertyAndValue As String In {"Path" & vbTab & Installation, "AppFriendlyName" & vbTab & "bizWizards Installer", "AuthNTLM" & vbTab & "False", "AppCreate" & vbTab & "1"}
            Assert.Contains(VirtualDirectory & propertyAndValue, stored)
        Next
        Assert.Contains("IExplore.exe opened Localhost/Installation/InstallationStart.aspx", output)

        ' A later fresh install finds the stored virtual directory and leaves it as it is.
        Directory.Delete(Path.Combine(folder, Installation))
        For Each source As String In Sources
            File.Delete(Target(source))
        Next
        ' Points the stored virtual directory elsewhere, so the second run's result shows whether
        ' it rewrote the entry.
        File.WriteAllLines(metabase, stored.Select(Function(l) l.Replace(vbTab & Installation, vbTab & "D:\elsewhere")))
        AddSources(Sources)
        Assert.Equal(0, Install(output))
        Assert.Contains(VirtualDirectory & "Path" & vbTab & "D:\elsewhere", File.ReadAllLines(metabase))
    End Sub

    <Fact>
    Public Sub UpgradeReplacesOnlyTheFilesAlreadyInstalled()
        Directory.CreateDirectory(Path.Combine(folder, Installation))
        File.WriteAllText(Target("powered_by.gif"), "old")
        File.WriteAllText(Target("installation_web.config"), "old")
        File.WriteAllText(Target("validation_error.gif"), "old")
        File.WriteAllText(metabase, "untouched")
        ' Adds every source except validation_error.gif, whose installed copy must then stay old.
        AddSources(Sources.Take(5))
        Dim output As String = Nothing
        Assert.Equal(0, Install(output))
        Assert.Equal("new powered_by.gif", File.ReadAllText(Target("powered_by.gif")))
        Assert.Equal("new installation_web.config", File.ReadAllText(Target("installation_web.config")))
        Assert.Equal("old", File.ReadAllText(Target("validation_error.gif")))
        ' installationstart.aspx was not installed before, so the upgrade leaves it in the source
        ' folder.
        Assert.False(File.Exists(Target("installationstart.aspx")))
        Assert.True(File.Exists(Path.Combine(folder, "C:\bizwizards\installationstart.aspx")))
        ' The metabase holds a bare word rather than a valid entry, and the upgrade must leave it
        ' as it was.
        Assert.Equal("untouched", File.ReadAllText(metabase))
        Assert.Contains("IExplore.exe opened Localhost/Installation/InstallationStart.aspx", output)
    End Sub

    <Fact>
    Public Sub MissingSourceStopsAFreshInstallBeforeTheIisStep()
        ' With no installation folder this is a fresh install, and validation_error.gif is missing
        ' from the sources.
        AddSources(Sources.Take(5))
        Dim output As String = Nothing
        Assert.NotEqual(0, Install(output))
        Assert.Contains("FileNotFoundException", output)
        ' No metabase file means the virtual-directory step was never reached.
        Assert.False(File.Exists(metabase))
        Assert.DoesNotContain("IExplore.exe", output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the scratch folder together with everything the installer left in it.
        Directory.Delete(folder, True)
    End Sub
End Class
