''' <summary>
''' CometEMailClient.exe run as its users run it, with its switches on the command line.
''' </summary>
Public Class EMailClientTests

    Private Shared ReadOnly msExe As String = TestRunner.RepoPath("out/CometEMailClient/CometEMailClient.exe")

    ''' <summary>E2: with no switches nothing is read, the missing one is named and the exit code is 1.</summary>
    Public Shared Sub TestNoSwitchesNamesTheMissingServer()
        Dim sOutput As String = ""
        Dim iExit As Integer = TestRunner.RunProgram(msExe, "", TestRunner.NewFolder(), sOutput)
        TestRunner.CheckHas(sOutput, "No SQLServerName command line arguement provided as /SQLServerName=")
        TestRunner.Check(iExit = 1, "exit code " & iExit)
    End Sub

End Class
