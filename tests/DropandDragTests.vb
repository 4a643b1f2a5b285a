''' <summary>
''' The drop-and-drag popup started by the program's own start, from DropandDragtoClipboard.exe
''' copied into a folder of its own.
''' </summary>
Public Class DropandDragTests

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

    ''' <summary>
    ''' Once the popup is idle: with "/Drop=file" among the arguments, raises the box's drag events
    ''' with that file and prints the effect; with "/Browse=name", clicks Browse... and, in the file
    ''' dialog's own idle, types that name and accepts; either way then prints the box and the X
    ''' clipboard (read by xclip while the popup still owns it). Else prints its labels and default
    ''' browse folder. Then closes it.
    ''' </summary>
    Public Shared Sub RegisterProbe()
        Dim fDone As Boolean = False
        Dim fChosen As Boolean = False
        Dim sDrop As String = Environment.GetCommandLineArgs().FirstOrDefault(Function(s) s.StartsWith("/Drop="))
        Dim sBrowse As String = Environment.GetCommandLineArgs().FirstOrDefault(Function(s) s.StartsWith("/Browse="))
        AddHandler Application.Idle,
            Sub()
                If sBrowse IsNot Nothing AndAlso Application.OpenForms.Count > 1 Then
                    If fChosen Then Return
                    fChosen = True
                    Dim frmDialog As Form = Application.OpenForms(1)
                    frmDialog.ActiveControl.Text = sBrowse.Substring(8)
                    frmDialog.AcceptButton.PerformClick()
                    Return
                End If
                If fDone OrElse Application.OpenForms.Count = 0 Then Return
                fDone = True
                Dim frm As Form = Application.OpenForms(0)
                Dim txtBox As Control = frm.Controls("txtDropAndDragHere")
                If sDrop IsNot Nothing Then
                    Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, {sDrop.Substring(6)}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                    For Each sEvent As String In {"OnDragEnter", "OnDragDrop"}
                        GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(txtBox, {e})
                    Next
                    Console.WriteLine("Effect=" & e.Effect.ToString())
                ElseIf sBrowse IsNot Nothing Then
                    CType(frm.Controls("cmdBrowse"), Button).PerformClick()
                Else
                    Console.WriteLine(frm.Controls("lblVersion").Text)
                    Console.WriteLine(frm.Controls("lblCopyright").Text)
                    Dim tGlobals As Type = Reflection.Assembly.GetEntryAssembly().GetType("Drop_and_Drag_to_Clipboard.basGlobalVariables")
                    Console.WriteLine("Default=" & tGlobals.GetField("gsDefaultDPToOpenOnBrowse").GetValue(Nothing))
                End If
                If sDrop IsNot Nothing OrElse sBrowse IsNot Nothing Then
                    Console.WriteLine("Box=" & txtBox.Text)
                    Dim pXclip As Process = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard -o") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    Dim tOut = pXclip.StandardOutput.ReadToEndAsync()
                    Dim dtEnd As Date = Now.AddSeconds(20)
                    Do Until pXclip.HasExited OrElse Now > dtEnd
                        Application.DoEvents()
                        Threading.Thread.Sleep(20)
                    Loop
                    Console.WriteLine("Clipboard=" & tOut.Result)
                End If
                frm.Close()
            End Sub
    End Sub

    ''' <summary>The window shows its release and copyright and takes /DefaultPath= of a folder that exists.</summary>
    Public Shared Sub TestStartShowsReleaseAndTakesDefaultPath()
        Dim sFolder As String = TestRunner.NewFolderWithBuildOf("DropandDragtoClipboard")
        Dim sDocuments As String = Directory.CreateDirectory(Path.Combine(sFolder, "documents")).FullName

        Dim sShown As String = TestRunner.RunChild("DropandDragTests.ProbeStart", """/DefaultPath=" & sDocuments & """", sFolder)
        TestRunner.CheckHas(sShown, "Release 1.0" & vbLf & "© Example Vendor 2001-2020" & vbLf)
        TestRunner.CheckHas(sShown, "Default=" & sDocuments & vbLf)
    End Sub

    ''' <summary>A file dropped on the box gives Copy and puts its path in the box and on the X clipboard.</summary>
    Public Shared Sub TestDropPutsPathOnClipboardAndInBox()
        Dim sFolder As String = TestRunner.NewFolderWithBuildOf("DropandDragtoClipboard")
        Dim sFile As String = Path.Combine(sFolder, "dropped file.txt")
        File.WriteAllText(sFile, "x")

        Dim sShown As String = TestRunner.RunChild("DropandDragTests.ProbeStart", """/Drop=" & sFile & """", sFolder)
        TestRunner.CheckHas(sShown, "Effect=Copy" & vbLf)
        TestRunner.CheckHas(sShown, "Box=" & sFile & vbLf)
        TestRunner.CheckHas(sShown, "Clipboard=" & sFile & vbLf)
    End Sub

    ''' <summary>
    ''' /DefaultPath= of a missing folder falls back to CometPath= in Comet.ini, then in
    ''' CometRun.ini, each only where its folder exists (kept with the platform's separator added,
    ''' so a file chosen there with Browse... has that folder's path); else none.
    ''' </summary>
    Public Shared Sub TestDefaultFolderFallsBackToCometIniThenCometRunIni()
        Dim sFolder As String = TestRunner.NewFolderWithBuildOf("DropandDragtoClipboard")
        Dim sFromComet As String = Directory.CreateDirectory(Path.Combine(sFolder, "fromComet")).FullName
        Dim sFromRun As String = Directory.CreateDirectory(Path.Combine(sFolder, "fromRun")).FullName
        Dim sMissing As String = """/DefaultPath=" & Path.Combine(sFolder, "missing") & """"
        Dim WriteIni = Sub(sName As String, sCometPath As String) File.WriteAllText(Path.Combine(sFolder, sName), "[Comet]" & vbCrLf & "CometPath=" & sCometPath & vbCrLf)

        WriteIni("Comet.ini", sFromComet)
        WriteIni("CometRun.ini", sFromRun)
        TestRunner.CheckHas(TestRunner.RunChild("DropandDragTests.ProbeStart", sMissing, sFolder), "Default=" & sFromComet & Path.DirectorySeparatorChar & vbLf)

        WriteIni("Comet.ini", Path.Combine(sFolder, "gone"))
        TestRunner.CheckHas(TestRunner.RunChild("DropandDragTests.ProbeStart", sMissing, sFolder), "Default=" & sFromRun & Path.DirectorySeparatorChar & vbLf)
        Dim sPick As String = Path.Combine(sFromRun, "pick.txt")
        File.WriteAllText(sPick, "x")
        Dim sChosen As String = TestRunner.RunChild("DropandDragTests.ProbeStart", sMissing & " /Browse=pick.txt", sFolder)
        TestRunner.CheckHas(sChosen, "Box=" & sPick & vbLf)
        TestRunner.CheckHas(sChosen, "Clipboard=" & sPick & vbLf)

        WriteIni("CometRun.ini", Path.Combine(sFolder, "gone"))
        TestRunner.CheckHas(TestRunner.RunChild("DropandDragTests.ProbeStart", sMissing, sFolder), "Default=" & vbLf)
    End Sub

End Class
