''' <summary>
''' The drop-and-drag popup started by the program's own start, from DropandDragtoClipboard.exe
''' copied into a folder of its own.
''' </summary>
Public Class DropandDragTests

    ''' <summary>A new folder holding the built popup.</summary>
    Public Shared Function NewPopupFolder() As String
        Dim sFolder As String = TestRunner.NewFolder()
        For Each sFile As String In Directory.GetFiles(TestRunner.RepoPath("out/DropandDragtoClipboard"))
            File.Copy(sFile, Path.Combine(sFolder, Path.GetFileName(sFile)))
        Next
        Return sFolder
    End Function

    ''' <summary>
    ''' Child: starts the DropandDragtoClipboard.exe of the current folder with this process's
    ''' arguments, in an application domain of its own, so that it is the entry assembly.
    ''' </summary>
    Public Shared Sub ProbeStart()
        Dim sExe As String = Path.Combine(Environment.CurrentDirectory, "DropandDragtoClipboard.exe")
        Dim adProgram As AppDomain = AppDomain.CreateDomain("program", Nothing, AppDomain.CurrentDomain.SetupInformation)
        adProgram.DoCallBack(AddressOf RegisterProbe)
        adProgram.ExecuteAssembly(sExe, Environment.GetCommandLineArgs().Skip(3).ToArray())
    End Sub

    ''' <summary>Once the popup is idle: prints its labels and default browse folder, then closes it.</summary>
    Public Shared Sub RegisterProbe()
        AddHandler Application.Idle,
            Sub()
                If Application.OpenForms.Count = 0 Then Return
                Dim frm As Form = Application.OpenForms(0)
                Console.WriteLine(frm.Controls("lblVersion").Text)
                Console.WriteLine(frm.Controls("lblCopyright").Text)
                Dim tGlobals As Type = Reflection.Assembly.GetEntryAssembly().GetType("Drop_and_Drag_to_Clipboard.basGlobalVariables")
                Console.WriteLine("Default=" & tGlobals.GetField("gsDefaultDPToOpenOnBrowse").GetValue(Nothing))
                frm.Close()
            End Sub
    End Sub

    ''' <summary>D1: the window shows its release and copyright and takes /DefaultPath= of a folder that exists.</summary>
    Public Shared Sub TestStartShowsReleaseAndTakesDefaultPath()
        Dim sFolder As String = NewPopupFolder()
        Dim sDocuments As String = Directory.CreateDirectory(Path.Combine(sFolder, "documents")).FullName

        Dim sShown As String = TestRunner.RunChild("DropandDragTests.ProbeStart", """/DefaultPath=" & sDocuments & """", sFolder)
        TestRunner.CheckHas(sShown, "Release 1.0" & vbLf & "© Example Vendor 2001-2020" & vbLf)
        TestRunner.CheckHas(sShown, "Default=" & sDocuments & vbLf)
    End Sub

End Class
