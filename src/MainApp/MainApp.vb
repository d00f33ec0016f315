' Deploys installer web files from C:\bizwizards into the web root and then opens the installer's
' start page in Internet Explorer. If the installation folder already exists, each of six files is
' swapped in only when both the installed copy and a new source copy are present. Otherwise the
' folders are created, all six files are moved, and an IIS virtual directory named "installation"
' is created under the first site through the IIS ADSI provider. Module fields carry the ADSI
' entries and flags between the steps of Main.
Imports System.DirectoryServices

Public Module MainApp

    ''' <summary>
    ''' Opened on the AppIsolated schema property, read once to set IISUnderNT, then disposed.
    ''' </summary>
    Dim IISSchema As DirectoryEntry
    Dim IISAdmin As DirectoryEntry
    Dim VDir As DirectoryEntry
    ''' <summary>
    ''' True when the schema declares AppIsolated as BOOLEAN. It decides the argument type passed to
    ''' AppCreate and whether AspEnableParentPaths is set.
    ''' </summary>
    Dim IISUnderNT As Boolean
    ''' <summary>
    ''' Stays empty until a child named "installation" is found. Any non-empty value means the
    ''' virtual directory exists and is left untouched.
    ''' </summary>
    Dim IISexists As String = ""

    Public Sub Main()
        ' An existing folder is treated as an earlier install. In this branch the IIS virtual
        ' directory is neither checked nor created.
        If System.IO.Directory.Exists("C:\inetpub\wwwroot\bizwizards\installation") = True Then

            'Replace the powered_by.gif
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\powered_by.gif") = True AndAlso System.IO.File.Exists("C:\bizwizards\powered_by.gif") = True Then
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\powered_by.gif")
                ' The old copy is deleted first because File.Move throws if the target already
                ' exists. Without a new copy in the source folder, the installed file stays as it is.
                System.IO.File.Move("C:\bizwizards\powered_by.gif", "C:\inetpub\wwwroot\bizwizards\installation\powered_by.gif")
            End If

            'Replace the tellador_logo_200x55.gif
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\tellador_logo_200x55.gif") = True AndAlso System.IO.File.Exists("C:\bizwizards\tellador_logo_200x55.gif") = True Then
                ' Same delete-then-move pattern as powered_by.gif. Each of the six files is
                ' handled independently, so a missing source skips only that file.
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\tellador_logo_200x55.gif")
                System.IO.File.Move("C:\bizwizards\tellador_logo_200x55.gif", "C:\inetpub\wwwroot\bizwizards\installation\tellador_logo_200x55.gif")
            End If

            'Replace the web.config
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\web.config") = True AndAlso System.IO.File.Exists("C:\bizwizards\installation_web.config") = True Then
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\web.config")
                System.IO.File.Move("C:\bizwizards\installation_web.config", "C:\inetpub\wwwroot\bizwizards\installation\web.config")
            End If

            'Replace the installationstart.aspx
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\installationstart.aspx") = True AndAlso System.IO.File.Exists("C:\bizwizards\installationstart.aspx") = True Then
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\installationstart.aspx")
                System.IO.File.Move("C:\bizwizards\installationstart.aspx", "C:\inetpub\wwwroot\bizwizards\installation\installationstart.aspx")
            End If

            'Replace the installationcomplete.aspx
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\installationcomplete.aspx") = True AndAlso System.IO.File.Exists("C:\bizwizards\installationcomplete.aspx") = True Then
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\installationcomplete.aspx")
                System.IO.File.Move("C:\bizwizards\installationcomplete.aspx", "C:\inetpub\wwwroot\bizwizards\installation\installationcomplete.aspx")
            End If

            'Replace the validation_error.gif
            If System.IO.File.Exists("C:\inetpub\wwwroot\bizwizards\installation\validation_error.gif") = True AndAlso System.IO.File.Exists("C:\bizwizards\validation_error.gif") = True Then
                System.IO.File.Delete("C:\inetpub\wwwroot\bizwizards\installation\validation_error.gif")
                System.IO.File.Move("C:\bizwizards\validation_error.gif", "C:\inetpub\wwwroot\bizwizards\installation\validation_error.gif")
            End If

        Else
            'Create the bizwizards directory
            System.IO.Directory.CreateDirectory("C:\inetpub\wwwroot\bizwizards")

            ' CreateDirectory also creates missing parent folders and does nothing if the folder
            ' already exists.
            System.IO.Directory.CreateDirectory("C:\inetpub\wwwroot\bizwizards\installation")

            System.IO.File.Move("C:\bizwizards\powered_by.gif", "C:\inetpub\wwwroot\bizwizards\installation\powered_by.gif")
            System.IO.File.Move("C:\bizwizards\tellador_logo_200x55.gif", "C:\inetpub\wwwroot\bizwizards\installation\tellador_logo_200x55.gif")
            System.IO.File.Move("C:\bizwizards\installation_web.config", "C:\inetpub\wwwroot\bizwizards\installation\web.config")
            System.IO.File.Move("C:\bizwizards\installationstart.aspx", "C:\inetpub\wwwroot\bizwizards\installation\installationstart.aspx")
            System.IO.File.Move("C:\bizwizards\installationcomplete.aspx", "C:\inetpub\wwwroot\bizwizards\installation\installationcomplete.aspx")
            System.IO.File.Move("C:\bizwizards\validation_error.gif", "C:\inetpub\wwwroot\bizwizards\installation\validation_error.gif")

            'Create Virtual directory if needed...
            IISSchema = New DirectoryEntry("IIS://localhost/Schema/AppIsolated")
            ' ToUpper makes the comparison case-insensitive. Any other syntax, such as an integer
            ' type, leaves IISUnderNT False.
            If IISSchema.Properties("Syntax").Value.ToString.ToUpper = "BOOLEAN" Then
                IISUnderNT = True
            Else
                IISUnderNT = False
            End If

            'The IISSchema is no longer needed...
            IISSchema.Dispose()

            'Ok, set up the IIS Admin next...
            IISAdmin = New DirectoryEntry("IIS://localhost/W3SVC/1/Root")

            ' This VDir is the loop's own variable, not the module field. Trim ignores surrounding
            ' spaces, but the comparison is case-sensitive, so only an exact lower-case
            ' "installation" sets the flag.
            For Each VDir As DirectoryEntry In IISAdmin.Children()
                If Trim(VDir.Name) = "installation" Then
                    IISexists = "Yes"
                End If
            Next

            If IISexists = "" Then
                ' Property writes below go to the new entry's property cache and are saved by
                ' CommitChanges at the end.
                VDir = IISAdmin.Children().Add("installation", "IIsWebVirtualDir")
                VDir.Properties("AccessRead")(0) = True
                VDir.Properties("AccessExecute")(0) = True
                VDir.Properties("AccessWrite")(0) = False
                VDir.Properties("AccessScript")(0) = True
                ' AuthNTLM is written again below. The later False is the value committed, so
                ' Basic is the only authentication left enabled.
                VDir.Properties("AuthNTLM")(0) = True 'IIS says not changeable, but...
                VDir.Properties("EnableDefaultDoc")(0) = True
                VDir.Properties("EnableDirBrowsing")(0) = False
                ' A comma-separated list of default documents, tried in the order given.
                VDir.Properties("DefaultDoc")(0) = "default.htm,default.aspx,default.asp"
                VDir.Properties("Path")(0) = "C:\inetpub\wwwroot\bizwizards\installation"
                VDir.Properties("AppFriendlyName")(0) = "bizWizards Installer"
                VDir.Properties("AuthBasic")(0) = True
                VDir.Properties("AuthNTLM")(0) = False
                VDir.Properties("AuthAnonymous")(0) = False
                If Not IISUnderNT Then VDir.Properties("AspEnableParentPaths")(0) = True
                If IISUnderNT Then
                    ' The argument's type matches the schema read earlier: a Boolean for a BOOLEAN
                    ' schema, the integer 1 otherwise.
                    VDir.Invoke("AppCreate", New Object() {False})
                Else
                    VDir.Invoke("AppCreate", New Object() {1})
                End If

                VDir.CommitChanges()
            End If
        End If

        ' Runs after either branch, including when no file was replaced. The URL has no scheme and
        ' is handed to IExplore.exe as its argument.
        System.Diagnostics.Process.Start("IExplore.exe", "Localhost/Installation/InstallationStart.aspx")

    End Sub

End Module
