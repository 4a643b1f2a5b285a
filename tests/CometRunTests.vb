Imports System.Reflection

''' <summary>
''' CometRun.exe copied into a folder of its own, as a site installs it, and started there.
''' </summary>
Public Class CometRunTests

    ''' <summary>
    ''' Child: runs basMain.Main of the CometRun.exe in the current folder, answering OK to a message
    ''' box it shows (the lock file prompt), and prints what the splash shows and the stop flag.
    ''' </summary>
    Public Shared Sub ShowSplashAfterMain()
        AddHandler Application.Idle, Sub() If Application.OpenForms.Count > 0 Then Application.OpenForms(Application.OpenForms.Count - 1).DialogResult = DialogResult.OK
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(Environment.CurrentDirectory, "CometRun.exe"))
        Dim tMain As Type = asm.GetType("CometRun.basMain")
        tMain.GetMethod("Main").Invoke(Nothing, Nothing)
        Dim oForms As Object = asm.GetType("CometRun.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim oSplash As Object = oForms.GetType().GetProperty("frmAbout").GetValue(oForms)
        Dim txtMessages As TextBox = oSplash.GetType().GetProperty("txtMessages", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(oSplash)
        Console.WriteLine(txtMessages.Text)
        Console.WriteLine("Stopped=" & tMain.GetField("gfStopLoadCondition").GetValue(Nothing).ToString)
    End Sub

    ''' <summary>In a folder with no settings file the splash stays open with the message.</summary>
    Public Shared Sub TestNoSettingsFileStaysOpenWithMessage()
        Dim sFolder As String = TestRunner.NewFolderWithBuildOf("CometRun")
        File.Delete(Path.Combine(sFolder, "CometRun.ini"))
        Dim p As Process = TestRunner.StartProgram(Path.Combine(sFolder, "CometRun.exe"), "", sFolder, "HOME", sFolder, "MONO_REGISTRY_PATH", Path.Combine(sFolder, "registry"))
        Try
            TestRunner.Check(Not p.WaitForExit(5000), "the splash closed by itself")
        Finally
            p.Kill()
        End Try

        Dim sSplash As String = TestRunner.RunChild("CometRunTests.ShowSplashAfterMain", "", sFolder)
        TestRunner.CheckHas(sSplash, "CometRun.ini does not exist")
        TestRunner.CheckHas(sSplash, "Stopped=True")
    End Sub

    ''' <summary>The login name that the loader names its per-user files after.</summary>
    Private Shared ReadOnly User As String = Environment.UserName

    ''' <summary>
    ''' A site as CometRun/start.sh lays it out, in a new loader folder: server/Update holds
    ''' Comet16.accde (text "frontend v1") and CurrentVersion.ini, CometINI.MDB is beside the loader,
    ''' the shipped CometRun.ini gets CometPath= the server folder and psSettings ("Name=Value"), the
    ''' Access stand-in in access/ is registered in registry/, the Notepad stand-in is in bin/.
    ''' </summary>
    Private Shared Function NewSite(ParamArray psSettings() As String) As String
        Dim sFolder As String = TestRunner.NewFolderWithBuildOf("CometRun")
        Dim sUpdate As String = Directory.CreateDirectory(Path.Combine(sFolder, "server/Update")).FullName
        File.WriteAllText(Path.Combine(sUpdate, "Comet16.accde"), "frontend v1")
        SetServerDate(sFolder, "2024-01-01 10:00")
        File.WriteAllText(Path.Combine(sFolder, "CometINI.MDB"), "")
        SetSettings(Path.Combine(sFolder, "CometRun.ini"), {"CometPath=" & sFolder & "/server/"}.Concat(psSettings).ToArray())
        Dim sAccess As String = Directory.CreateDirectory(Path.Combine(sFolder, "access")).FullName
        File.Copy(TestRunner.RepoPath("out/MSACCESS/MSACCESS.EXE"), Path.Combine(sAccess, "MSACCESS.EXE"))
        Dim sCommand As String = Directory.CreateDirectory(Path.Combine(sFolder, "registry/LocalMachine/software/classes/access.application.16/shell/open/command")).FullName
        File.WriteAllText(Path.Combine(sCommand, "values.xml"), "<values>" & vbLf & "<value name=""""" & vbLf & "type=""string"">&quot;" & sAccess & "/MSACCESS.EXE&quot; &quot;%1&quot;</value>" & vbLf & "</values>" & vbLf)
        Dim sBin As String = Directory.CreateDirectory(Path.Combine(sFolder, "bin")).FullName
        For Each sName As String In {"Notepad.exe", "notepad.exe"}
            File.Copy(TestRunner.RepoPath("out/Notepad/Notepad.exe"), Path.Combine(sBin, sName))
        Next
        Process.Start("chmod", "755 " & sBin & "/Notepad.exe " & sBin & "/notepad.exe").WaitForExit()
        Return sFolder
    End Function

    ''' <summary>Sets each "Name=Value" of psSettings on its line of the settings file psIniFile.</summary>
    Private Shared Sub SetSettings(psIniFile As String, ParamArray psSettings() As String)
        Dim sText As String = File.ReadAllText(psIniFile)
        For Each sSetting As String In psSettings
            Dim sName As String = sSetting.Substring(0, sSetting.IndexOf("=") + 1)
            sText = System.Text.RegularExpressions.Regex.Replace(sText, "(?m)^" & sName & "[^\r\n]*", sSetting)
        Next
        File.WriteAllText(psIniFile, sText)
    End Sub

    ''' <summary>Writes Date New Version Copied= in the server's Update/CurrentVersion.ini.</summary>
    Private Shared Sub SetServerDate(psFolder As String, psDate As String)
        File.WriteAllText(Path.Combine(psFolder, "server/Update/CurrentVersion.ini"), "Date New Version Copied=" & psDate & vbCrLf)
    End Sub

    ''' <summary>The site's own registry folders, and its Notepad stand-in first on PATH.</summary>
    Private Shared Function SiteEnvironment(psFolder As String) As String()
        Return {"HOME", Path.Combine(psFolder, "home"), "MONO_REGISTRY_PATH", Path.Combine(psFolder, "registry"),
                "PATH", Path.Combine(psFolder, "bin") & ":" & Environment.GetEnvironmentVariable("PATH")}
    End Function

    ''' <summary>Runs the loader psLoader of the site to its end, as a user starts it.</summary>
    Private Shared Sub RunLoader(psFolder As String, Optional psLoader As String = "CometRun.exe")
        Dim sOutput As String = ""
        TestRunner.Check(TestRunner.RunProgram(Path.Combine(psFolder, psLoader), "", psFolder, sOutput, SiteEnvironment(psFolder)) = 0, psLoader & " failed: " & sOutput)
    End Sub

    ''' <summary>Runs basMain.Main of the site's loader in a child and returns what the splash shows.</summary>
    Private Shared Function RunMain(psFolder As String) As String
        Dim sOutput As String = ""
        TestRunner.RunProgram(GetType(TestRunner).Assembly.Location, "--child CometRunTests.ShowSplashAfterMain", psFolder, sOutput, SiteEnvironment(psFolder))
        Return sOutput
    End Function

    ''' <summary>The text of psFile once it holds psPart (15 s at most), else what it holds then.</summary>
    Private Shared Function WaitForText(psFile As String, psPart As String) As String
        Dim sText As String = ""
        For i As Integer = 1 To 60
            If File.Exists(psFile) Then sText = File.ReadAllText(psFile)
            If sText.Contains(psPart) Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Return sText
    End Function

    ''' <summary>What the site's Access stand-in recorded, once it has recorded a start; then clears it.</summary>
    Private Shared Function AccessRecord(psFolder As String) As String
        Dim sRecord As String = WaitForText(Path.Combine(psFolder, "access/MSACCESS.txt"), "exists=")
        File.Delete(Path.Combine(psFolder, "access/MSACCESS.txt"))
        Return sRecord
    End Function

    ''' <summary>Ends the site's Notepad stand-ins (waiting 15 s at most for one) and returns their command lines.</summary>
    Private Shared Function EndNotepad(psFolder As String) As String
        Dim sCommandLines As String = ""
        For i As Integer = 1 To 60
            For Each p As Process In Process.GetProcesses()
                Dim sCommandLine As String = ""
                Try
                    sCommandLine = File.ReadAllText("/proc/" & p.Id & "/cmdline").Replace(vbNullChar, " ")
                Catch ex As IOException
                End Try
                If sCommandLine.Contains(Path.Combine(psFolder, "bin") & "/") Then
                    sCommandLines &= sCommandLine & vbLf
                    p.Kill()
                End If
            Next
            If sCommandLines <> "" Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Return sCommandLines
    End Function

    ''' <summary>
    ''' A multi-copy launch deletes zComet copies older than Days to Keep Temp Files, copies the
    ''' server frontend to a new zComet&lt;time&gt;&lt;user&gt;.accde, makes &lt;user&gt;_INI.mdb,
    ''' starts Access with both, and the splash closes by itself. A CometPathOld= line above
    ''' CometPath= is not taken for it, and Office found by its 32-bit InstallRoot key takes the
    ''' 32-bit frontend.
    ''' </summary>
    Public Shared Sub TestMultiCopyLaunch()
        Dim sFolder As String = NewSite()
        Dim sIni As String = Path.Combine(sFolder, "CometRun.ini")
        File.WriteAllText(sIni, "CometPathOld=" & sFolder & "/oldserver/" & vbCrLf & File.ReadAllText(sIni))
        Directory.CreateDirectory(Path.Combine(sFolder, "registry/LocalMachine/software/wow6432node/microsoft/office/16.0/common/installroot"))
        Dim sOld As String = Path.Combine(sFolder, "zComet20240101000000" & User & ".accde")
        Dim sRecent As String = Path.Combine(sFolder, "zComet20240102000000" & User & ".accde")
        File.WriteAllText(sOld, "")
        File.SetLastWriteTime(sOld, Now.AddDays(-4))
        File.WriteAllText(sRecent, "")
        File.SetLastWriteTime(sRecent, Now.AddDays(-2))
        RunLoader(sFolder)

        TestRunner.Check(Not File.Exists(sOld) And File.Exists(sRecent), "zComet copies past 3 days not deleted, or newer ones deleted")
        Dim sNew As String = Path.GetFileName(Directory.GetFiles(sFolder, "zComet*.accde").Single(Function(f) f <> sRecent))
        TestRunner.Check(System.Text.RegularExpressions.Regex.IsMatch(sNew, "^zComet\d{14,16}" & User & "\.accde$"), "new copy named " & sNew)
        TestRunner.Check(File.ReadAllText(Path.Combine(sFolder, sNew)) = "frontend v1", "the new copy is not the server frontend")
        TestRunner.Check(File.Exists(Path.Combine(sFolder, User & "_INI.mdb")), User & "_INI.mdb not made")
        TestRunner.CheckHas(AccessRecord(sFolder), "Command line: " & sFolder & "\" & sNew & " /cmd " & User & "_INI.mdb" & vbLf & "Frontend: " & sFolder & "\" & sNew & " exists=True")
    End Sub

    ''' <summary>
    ''' Single-user launches keep one Comet16.accde: copied when missing, refreshed while no
    ''' server date is stored for it and when Date New Version Copied changes, kept while it is current.
    ''' A refresh after the lock file prompt stores the date too; a new date whose frontend is missing
    ''' on the server stops and stores none, so the next launch refreshes.
    ''' </summary>
    Public Shared Sub TestSingleUserLaunchRefreshesOnNewServerDate()
        Dim sFolder As String = NewSite("Single Comet Launch Mode=Yes")
        Dim sLocal As String = Path.Combine(sFolder, "Comet16.accde")
        RunLoader(sFolder)
        TestRunner.CheckHas(AccessRecord(sFolder), "Command line: " & sFolder & "\Comet16.accde" & vbLf & "Frontend: " & sFolder & "\Comet16.accde exists=True")
        TestRunner.Check(File.ReadAllText(sLocal) = "frontend v1", "missing frontend not copied")
        TestRunner.CheckHas(File.ReadAllText(Path.Combine(sFolder, "CometRunLogFile.txt")), "Copying Comet version since destination file did not exist")

        ' server frontend, server date, local frontend after the launch
        For Each asStep As String() In {({"frontend v2", "2024-01-01 10:00", "frontend v2"}), ({"frontend v3", "2024-01-01 10:00", "frontend v2"}), ({"frontend v4", "2024-02-01 10:00", "frontend v4"})}
            File.WriteAllText(Path.Combine(sFolder, "server/Update/Comet16.accde"), asStep(0))
            SetServerDate(sFolder, asStep(1))
            RunLoader(sFolder)
            TestRunner.CheckHas(AccessRecord(sFolder), "exists=True")
            TestRunner.Check(File.ReadAllText(sLocal) = asStep(2), "with server " & asStep(0) & " of " & asStep(1) & " the local frontend is " & File.ReadAllText(sLocal))
        Next
        TestRunner.CheckHas(File.ReadAllText(Path.Combine(sFolder, "CometRunLogFile.txt")), "Setting Comet version key to 2024-02-01 10:00")

        Dim sServer As String = Path.Combine(sFolder, "server/Update/Comet16.accde")
        File.WriteAllText(Path.Combine(sFolder, "Comet16.laccdb"), "")
        File.WriteAllText(sServer, "frontend v5")
        SetServerDate(sFolder, "2024-03-01 10:00")
        TestRunner.CheckHas(RunMain(sFolder), "The lockfile")
        File.WriteAllText(sServer, "frontend v6")
        TestRunner.Check(Not RunMain(sFolder).Contains("The lockfile"), "the lock file prompt came again for a date already copied")
        TestRunner.Check(File.ReadAllText(sLocal) = "frontend v5", "after the lock file prompt the local frontend is " & File.ReadAllText(sLocal))

        File.Delete(sServer)
        SetServerDate(sFolder, "2024-04-01 10:00")
        Dim tNotepad As Task(Of String) = Task.Run(Function() EndNotepad(sFolder))
        TestRunner.CheckHas(RunMain(sFolder), "Stopped=True")
        tNotepad.Wait()
        File.WriteAllText(sServer, "frontend v7")
        RunMain(sFolder)
        TestRunner.Check(File.ReadAllText(sLocal) = "frontend v7", "after a stop on a missing server frontend the local frontend is " & File.ReadAllText(sLocal))
    End Sub

    ''' <summary>
    ''' A loader named CometRDS.exe in single mode copies CometRun.exe to &lt;user&gt;.exe, makes
    ''' &lt;user&gt;_INI.mdb and starts that copy, which runs the single-user launch of &lt;user&gt;.accde.
    ''' </summary>
    Public Shared Sub TestMultiUserLaunchStartsPerUserLoader()
        Dim sFolder As String = NewSite("Single Comet Launch Mode=Yes")
        File.Copy(Path.Combine(sFolder, "CometRun.exe"), Path.Combine(sFolder, "CometRDS.exe"))
        RunLoader(sFolder, "CometRDS.exe")

        TestRunner.CheckHas(File.ReadAllText(Path.Combine(sFolder, "CometRDSLogFile_MultiUser.txt")), "Launching " & sFolder & "\" & User & ".exe")
        TestRunner.Check(File.Exists(Path.Combine(sFolder, User & ".exe")) And File.Exists(Path.Combine(sFolder, User & "_INI.mdb")), User & ".exe or " & User & "_INI.mdb not made")
        TestRunner.CheckHas(AccessRecord(sFolder), "Frontend: " & sFolder & "\" & User & ".accde exists=True")
        TestRunner.CheckHas(WaitForText(Path.Combine(sFolder, User & "LogFile.txt"), "Launching Comet using shortcut"), "Launching Comet for Single User")
    End Sub

    ''' <summary>
    ''' A single-user launch whose CometPath has no Update/Comet16.accde stops: Access is not
    ''' started, the splash stays open, and the log is written and shown in Notepad.
    ''' </summary>
    Public Shared Sub TestStopWritesLogAndShowsItInNotepad()
        Dim sFolder As String = NewSite("Single Comet Launch Mode=Yes")
        File.Delete(Path.Combine(sFolder, "server/Update/Comet16.accde"))
        Dim p As Process = TestRunner.StartProgram(Path.Combine(sFolder, "CometRun.exe"), "", sFolder, SiteEnvironment(sFolder))
        Try
            TestRunner.CheckHas(EndNotepad(sFolder), "/bin/notepad.exe " & sFolder & "\CometRunLogFile.txt")
            TestRunner.CheckHas(File.ReadAllText(Path.Combine(sFolder, "CometRunLogFile.txt")), "server/\Update\Comet16.accde from the variable 'CometPath'")
            TestRunner.Check(Not p.WaitForExit(2000), "the splash closed by itself")
            TestRunner.Check(Not File.Exists(Path.Combine(sFolder, "access/MSACCESS.txt")), "Access was started")
        Finally
            p.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Single-user refresh rules: a local frontend over Max Frontend File Size Before Replacement, or
    ''' Always Replace Comet, is refreshed before any date check; with automatic update on, a missing
    ''' version file or one without a date stops the launch; with it off, so does a blank CometPath=.
    ''' </summary>
    Public Shared Sub TestSingleUserRefreshRules()
        Dim sFolder As String = NewSite("Single Comet Launch Mode=Yes", "Max Frontend File Size Before Replacement=5")
        Dim sLocal As String = Path.Combine(sFolder, "Comet16.accde")
        File.WriteAllText(sLocal, "local copy")
        TestRunner.CheckHas(RunMain(sFolder), "which has exceeded the maximum limit")
        TestRunner.Check(File.ReadAllText(sLocal) = "frontend v1", "a frontend over the size limit was not refreshed")

        SetSettings(Path.Combine(sFolder, "Comet.ini"), "Max Frontend File Size Before Replacement=", "Always Replace Comet=Yes")
        File.WriteAllText(sLocal, "local copy")
        TestRunner.CheckHas(RunMain(sFolder), "(Always replace Comet=Yes)")
        TestRunner.Check(File.ReadAllText(sLocal) = "frontend v1", "Always Replace Comet did not refresh")
        TestRunner.CheckHas(AccessRecord(sFolder), "exists=True")

        SetSettings(Path.Combine(sFolder, "Comet.ini"), "Always Replace Comet=No")
        Dim sVersionFile As String = Path.Combine(sFolder, "server/Update/CurrentVersion.ini")
        For Each sVersionText As String In {Nothing, "Date New Version Copied=" & vbCrLf}
            If sVersionText Is Nothing Then File.Delete(sVersionFile) Else File.WriteAllText(sVersionFile, sVersionText)
            ' The stop shows the log in Notepad, which holds the child's output open until it ends.
            Dim tNotepad As Task(Of String) = Task.Run(Function() EndNotepad(sFolder))
            Dim sSplash As String = RunMain(sFolder)
            TestRunner.CheckHas(tNotepad.Result, "CometRunLogFile.txt")
            TestRunner.CheckHas(sSplash, If(sVersionText Is Nothing, "could not find the new version control file", "'Date New Version Copied' cannot be read"))
            TestRunner.CheckHas(sSplash, "Stopped=True")
        Next
        SetSettings(Path.Combine(sFolder, "Comet.ini"), "CometPath=", "Use Comet Automatic Update Process=No")
        Dim tStopNotepad As Task(Of String) = Task.Run(Function() EndNotepad(sFolder))
        TestRunner.CheckHas(RunMain(sFolder), "is missing the setting 'CometPath='")
        TestRunner.CheckHas(tStopNotepad.Result, "CometRunLogFile.txt")
        TestRunner.Check(Not File.Exists(Path.Combine(sFolder, "access/MSACCESS.txt")), "Access was started after a version file or CometPath stop")
    End Sub

    ''' <summary>
    ''' The workgroup switch: with CometWG.mdw beside the loader Access gets /wrkgrp and /User before
    ''' /cmd; Ignore Workgroup File=Yes leaves them out.
    ''' </summary>
    Public Shared Sub TestWorkgroupSwitch()
        Dim sFolder As String = NewSite()
        File.WriteAllText(Path.Combine(sFolder, "CometWG.mdw"), "")
        RunMain(sFolder)
        TestRunner.CheckHas(AccessRecord(sFolder), ".accde /wrkgrp " & sFolder & "\CometWG.mdw /User user /cmd " & User & "_INI.mdb")

        SetSettings(Path.Combine(sFolder, "Comet.ini"), "Ignore Workgroup File=Yes")
        RunMain(sFolder)
        Dim sRecord As String = AccessRecord(sFolder)
        TestRunner.CheckHas(sRecord, ".accde /cmd " & User & "_INI.mdb")
        TestRunner.Check(Not sRecord.Contains("/wrkgrp"), "Ignore Workgroup File=Yes still passes /wrkgrp")
    End Sub

End Class
