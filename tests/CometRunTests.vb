Imports System.Reflection

''' <summary>
''' CometRun.exe copied into a folder of its own, as a site installs it, and started there.
''' </summary>
Public Class CometRunTests

    ''' <summary>A new folder holding the built loader, with its own registry folders.</summary>
    Public Shared Function NewLoaderFolder() As String
        Dim sFolder As String = TestRunner.NewFolder()
        For Each sFile As String In Directory.GetFiles(TestRunner.RepoPath("out/CometRun"))
            File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
        Next
        Return sFolder
    End Function

    ''' <summary>
    ''' Child: runs basMain.Main of the CometRun.exe in the current folder and prints what the splash
    ''' shows and the stop flag.
    ''' </summary>
    Public Shared Sub ShowSplashAfterMain()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(Environment.CurrentDirectory, "CometRun.exe"))
        Dim tMain As Type = asm.GetType("CometRun.basMain")
        tMain.GetMethod("Main").Invoke(Nothing, Nothing)
        Dim oForms As Object = asm.GetType("CometRun.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim oSplash As Object = oForms.GetType().GetProperty("frmAbout").GetValue(oForms)
        Dim txtMessages As TextBox = oSplash.GetType().GetProperty("txtMessages", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(oSplash)
        Console.WriteLine(txtMessages.Text)
        Console.WriteLine("Stopped=" & tMain.GetField("gfStopLoadCondition").GetValue(Nothing).ToString)
    End Sub

    ''' <summary>C1, C5: in a folder with no settings file the splash stays open with the message.</summary>
    Public Shared Sub TestNoSettingsFileStaysOpenWithMessage()
        Dim sFolder As String = NewLoaderFolder()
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

End Class
