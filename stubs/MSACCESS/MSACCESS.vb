' Stand-in for MS Access (MSACCESS.EXE), the host program that CometRun starts with the frontend.
' It opens nothing: it records the command line it was given and whether the frontend file, its
' first argument, exists (backslashes read as slashes), in MSACCESS.txt beside itself and on standard
' output, then ends. Register it as Access 16 in Mono's registry: the default value of
' HKLM\SOFTWARE\Classes\Access.Application.16\shell\open\command = "<path>\MSACCESS.EXE" "%1".
Module MSACCESS

    Sub Main(args As String())
        Dim sFrontend As String = If(args.Length > 0, args(0), "")
        Dim sRecord As String = "Command line: " & String.Join(" ", args.Select(Function(a) If(a.Contains(" "), """" & a & """", a))) & vbLf &
            "Frontend: " & sFrontend & " exists=" & File.Exists(sFrontend.Replace("\", "/")) & vbLf
        Console.Write(sRecord)
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MSACCESS.txt"), sRecord)
    End Sub

End Module
