' Builds the text of a settings file for the loader, made of key=value lines each followed by a
' blank line and then comment lines starting with ";", and writes it to the given path through
' fncCreateTextFile, showing a message box if that call does not return "** SUCCESS **".
' Separately, finds the newest installed Excel by trying to start late-bound COM objects from
' "Excel.Application.17" down to "Excel.Application.8" and returning the first version that
' starts, or 0. Option Strict Off is needed for the late-bound quit calls on the Object that
' CreateObject returns.
Option Compare Text
Option explicit on
Option Strict Off

Module basxUnused_Obsolete

    Public Sub subCreateINIFile(ByRef sDPFEOfINIFile As String _
                                , ByRef psCometClientRootDP_BS As String _
                                , ByRef pfUseCometUpdateProcess As Boolean _
                                )
        'NEW: 09-11-20
        On Error GoTo PROC_ERR

        Const ThisProcedure As String = "subCreateINIFile"

        'the backslash at the end of the variable CometPath= is REQUIRED 

        'Window is 80 characters wide with the font style
        '12345678901234567890123456789012345678901234567890123456789012345678901234567890

        Dim sText As String
        Dim sRtn As String
        ' psCometClientRootDP_BS is concatenated as is, here and in the Update path below, so
        ' "D:\Comet\" yields "D:\Comet\Update\CurrentVersion.ini"; without the trailing backslash
        ' the folder and file names would run together.
        sText = "CometPath=" & psCometClientRootDP_BS & vbCrLf & vbCrLf
        ' Only this setting depends on an argument; the other keys are written with fixed defaults
        ' or empty values.
        If pfUseCometUpdateProcess Then
            sText = sText & "Use Comet Automatic Update Process=YES" & vbCrLf & vbCrLf
        Else
            sText = sText & "Use Comet Automatic Update Process=NO" & vbCrLf & vbCrLf
        End If
        sText = sText & "Disable Lockfile Warning=No" & vbCrLf & vbCrLf
        sText = sText & "Always Replace Comet=No" & vbCrLf & vbCrLf
        sText = sText & "Internet Trial Mode=No" & vbCrLf & vbCrLf
        sText = sText & "Override App Filename=" & vbCrLf & vbCrLf
        sText = sText & "Override Access EXE location=" & vbCrLf & vbCrLf
        sText = sText & "Ignore Workgroup File=" & vbCrLf & vbCrLf
        sText = sText & ";============================================================" & vbCrLf
        ' The version numbers come from the running assembly, so version 3.2 writes ";
        ' Comet Loader 3.2".
        sText = sText & ";        Comet Loader " & My.Application.Info.Version.Major & "." _
                    & My.Application.Info.Version.Minor & vbCrLf
        sText = sText & vbCrLf & vbCrLf
        sText = sText & ";        The above variable CometPath is the root folder of the Comet server files." & vbCrLf & vbCrLf
        sText = sText & vbCrLf & vbCrLf & vbCrLf
        sText = sText & ";        Shown is the path and filename of a text file which the loader will use " _
                & "to determine if there is a new version copied. " & vbCrLf
        sText = sText & ";        Comet will create a usable file called """ _
                    & psCometClientRootDP_BS & "Update\CurrentVersion.ini""." & vbCrLf
        sText = sText & ";        Extract the Comet frontend MDE files into the ..\Update folder as these will be " _
                    & "copied to the desktop automatically. " & vbCrLf
        sText = sText & ";        There are no special date format issues to be aware of. " & vbCrLf
        sText = sText & ";        This file should be copied to the location specified in this file, normally on the " _
                    & "server in ..\Comet\Update\ folder" & vbCrLf
        sText = sText & ";        Enter the date the new version was copied.  You may optionally use the Comet version date. " _
                    & " Either date will work. " & vbCrLf
        ' The sample line carries the current time in yyyy-MM-dd HH:mm form, with a 24-hour clock
        ' and zero-padded fields.
        sText = sText & ";        It must contain one line, the variable (a new line starting with):" _
                    & "Date New Version Copied=" & Format(Now, "yyyy-MM-dd HH:mm") & vbCrLf & vbCrLf
        sRtn = fncCreateTextFile(sDPFEOfINIFile, sText, False)
        ' Any return other than the exact success string counts as failure and is shown to the
        ' user together with the path.
        If sRtn <> "** SUCCESS **" Then
            Call MsgBox("Comet could not create new file " & sDPFEOfINIFile & " Error=" & sRtn, vbCritical)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' A runtime error anywhere above shows its message with the procedure name and leaves
        ' through PROC_EXIT.
        MsgBox(Err.Description & " in " & ThisProcedure)
        Resume PROC_EXIT

    End Sub


    ''' <summary>
    ''' Returns a Byte holding the found major version, or 0 when no listed version could be
    ''' started; each instance that does start is quit once found.
    ''' </summary>
    Public Function fncWhatVersionOfExcelInstalled() As Byte
        On Error GoTo PROC_ERR

        'FROM: https://support.microsoft.com/en-gb/office/what-versions-of-excel-are-available-158c7b26-2708-4f09-8785-1e64f0fd0643

        Const ThisProcedure As String = "fncWhatVersionOfOfficeInstalled"
        Dim TestExcel As Object
        Dim bExcelErrorBound As Boolean

        ' Only PROC_ERR sets this flag. A failing CreateObject jumps there, the flag becomes True,
        ' and Resume Next returns to the If below, which then takes the Else branch and tries the
        ' next lower version.
        bExcelErrorBound = False
        TestExcel = CreateObject("Excel.Application.17")
        If Not bExcelErrorBound Then
            fncWhatVersionOfExcelInstalled = 17
            'NEW: 09-12-20
            Dim fIsOffice64Bit As Boolean = fncIsOffice64Bit(fncWhatVersionOfExcelInstalled)

            TestExcel.quit
            TestExcel = Nothing
            bExcelErrorBound = False
        Else
            bExcelErrorBound = False
            TestExcel = CreateObject("Excel.Application.16")
            If Not bExcelErrorBound Then
                fncWhatVersionOfExcelInstalled = 16
                'NEW: 09-12-20
                Dim fIsOffice64Bit As Boolean = fncIsOffice64Bit(fncWhatVersionOfExcelInstalled)

                TestExcel.quit
                TestExcel = Nothing
                bExcelErrorBound = False
            Else
                bExcelErrorBound = False
                TestExcel = CreateObject("Excel.Application.15")
                If Not bExcelErrorBound Then
                    fncWhatVersionOfExcelInstalled = 15
                    'NEW: 09-12-20
                    Dim fIsOffice64Bit As Boolean = fncIsOffice64Bit(fncWhatVersionOfExcelInstalled)

                    TestExcel.quit
                    TestExcel = Nothing
                Else
                    bExcelErrorBound = False
                    TestExcel = CreateObject("Excel.Application.14")
                    If Not bExcelErrorBound Then
                        fncWhatVersionOfExcelInstalled = 14
                        'NEW: 09-12-20
                        Dim fIsOffice64Bit As Boolean = fncIsOffice64Bit(fncWhatVersionOfExcelInstalled)

                        TestExcel.quit
                        TestExcel = Nothing
                    Else
                        bExcelErrorBound = False
                        ' Version 13 is not tried, so after 14 the search moves straight to 12.
                        TestExcel = CreateObject("Excel.Application.12")
                        If Not bExcelErrorBound Then
                            fncWhatVersionOfExcelInstalled = 12
                            TestExcel.quit
                            TestExcel = Nothing
                        Else
                            bExcelErrorBound = False
                            TestExcel = CreateObject("Excel.Application.11")
                            If Not bExcelErrorBound Then
                                fncWhatVersionOfExcelInstalled = 11
                                TestExcel.quit
                                TestExcel = Nothing
                            Else
                                bExcelErrorBound = False
                                TestExcel = CreateObject("Excel.Application.10")
                                If Not bExcelErrorBound Then
                                    fncWhatVersionOfExcelInstalled = 10
                                    TestExcel.quit
                                    TestExcel = Nothing
                                Else
                                    bExcelErrorBound = False
                                    TestExcel = CreateObject("Excel.Application.9")
                                    If Not bExcelErrorBound Then
                                        fncWhatVersionOfExcelInstalled = 9
                                        TestExcel.quit
                                        TestExcel = Nothing
                                    Else
                                        bExcelErrorBound = False
                                        TestExcel = CreateObject("Excel.Application.8")
                                        If Not bExcelErrorBound Then
                                            fncWhatVersionOfExcelInstalled = 8
                                            TestExcel.quit
                                            TestExcel = Nothing
                                        Else
                                            ' Reached only when all nine ProgIDs fail to create.
                                            fncWhatVersionOfExcelInstalled = 0
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

PROC_EXIT:
        Exit Function

PROC_ERR:
        ' Any runtime error in the function lands here, sets the flag and continues at the
        ' statement after the one that failed.
        bExcelErrorBound = True
        Resume Next

    End Function

End Module
