Imports System.Reflection

''' <summary>
''' Runs every Public Shared Sub whose name starts with "Test" in the public classes here, in the
''' order written, and ends with the line "N passed, N failed". A name given on the command line
''' runs only the tests whose Class.Method holds it. "--child Class.Method args" runs one Sub in
''' this process, for tests that need a program's own command line.
''' </summary>
Public Class TestRunner

    <STAThread>
    Public Shared Function Main(args As String()) As Integer
        If args.Length >= 2 AndAlso args(0) = "--child" Then
            Dim sParts() As String = args(1).Split("."c)
            GetType(TestRunner).Assembly.GetType("CometTests." & sParts(0)).GetMethod(sParts(1)).Invoke(Nothing, Nothing)
            Return 0
        End If

        Dim iPassed As Integer = 0
        Dim iFailed As Integer = 0
        For Each tClass As Type In GetType(TestRunner).Assembly.GetTypes().Where(Function(t) t.IsPublic).OrderBy(Function(t) t.Name)
            For Each mTest As MethodInfo In tClass.GetMethods(BindingFlags.Public Or BindingFlags.Static).Where(Function(m) m.Name.StartsWith("Test")).OrderBy(Function(m) m.MetadataToken)
                Dim sName As String = tClass.Name & "." & mTest.Name
                If args.Length > 0 AndAlso Not sName.Contains(args(0)) Then Continue For
                Try
                    mTest.Invoke(Nothing, Nothing)
                    iPassed += 1
                    Console.WriteLine("PASS " & sName)
                Catch ex As TargetInvocationException
                    iFailed += 1
                    Console.WriteLine("FAIL " & sName & ": " & ex.InnerException.Message)
                End Try
            Next
        Next
        Console.WriteLine(iPassed & " passed, " & iFailed & " failed")
        Return If(iFailed = 0, 0, 1)
    End Function

    ''' <summary>Fails the running test with psWhat unless pfCondition holds.</summary>
    Public Shared Sub Check(pfCondition As Boolean, psWhat As String)
        If Not pfCondition Then Throw New Exception(psWhat)
    End Sub

    ''' <summary>Fails unless psText holds psPart.</summary>
    Public Shared Sub CheckHas(psText As String, psPart As String)
        Check(psText IsNot Nothing AndAlso psText.Contains(psPart), "expected """ & psPart & """ in:" & vbLf & psText)
    End Sub

    ''' <summary>The folder that holds build.sh.</summary>
    Public Shared Function RepoPath(psRelative As String) As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", psRelative))
    End Function

    ''' <summary>A new empty folder under the system temp folder.</summary>
    Public Shared Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "comet-test-" & Guid.NewGuid().ToString("N").Substring(0, 12))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>A new folder holding a copy of what the build put in out/psProject.</summary>
    Public Shared Function NewFolderWithBuildOf(psProject As String) As String
        Dim sFolder As String = NewFolder()
        For Each sFile As String In Directory.GetFiles(RepoPath("out/" & psProject))
            File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
        Next
        Return sFolder
    End Function

    ''' <summary>
    ''' Starts a managed program under Mono with MONO_IOMAP=all, as the README's start commands do.
    ''' Each pair of psEnvironment is a variable name and its value.
    ''' </summary>
    Public Shared Function StartProgram(psExe As String, psArguments As String, psFolder As String, ParamArray psEnvironment() As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & psExe & """ " & psArguments)
        psi.WorkingDirectory = psFolder
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        For i As Integer = 0 To psEnvironment.Length - 2 Step 2
            psi.EnvironmentVariables(psEnvironment(i)) = psEnvironment(i + 1)
        Next
        Return Process.Start(psi)
    End Function

    ''' <summary>Runs a program to its end (60 s at most) and returns its exit code and output.</summary>
    Public Shared Function RunProgram(psExe As String, psArguments As String, psFolder As String, ByRef psOutput As String, ParamArray psEnvironment() As String) As Integer
        Dim p As Process = StartProgram(psExe, psArguments, psFolder, psEnvironment)
        Dim tErr = p.StandardError.ReadToEndAsync()
        Dim tOut = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(60000) Then
            p.Kill()
            Throw New Exception(Path.GetFileName(psExe) & " did not end within 60 s")
        End If
        psOutput = tOut.Result & tErr.Result
        Return p.ExitCode
    End Function

    ''' <summary>Runs "--child psClassMethod" in a new test process with psArguments after it.</summary>
    Public Shared Function RunChild(psClassMethod As String, psArguments As String, psFolder As String) As String
        Dim sOutput As String = ""
        Dim iExit As Integer = RunProgram(GetType(TestRunner).Assembly.Location, "--child " & psClassMethod & " " & psArguments, psFolder, sOutput)
        Check(iExit = 0, psClassMethod & " failed: " & sOutput)
        Return sOutput
    End Function

End Class
