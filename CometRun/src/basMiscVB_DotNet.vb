Option Compare Text
Imports Microsoft.Win32
Imports System.IO

Module basMiscVB_DotNet
    ''' <summary>
    ''' Advanced version checking for null-like variants
    ''' (Null, DBNull, Empty, String "", empty string array, Nothing, etc.)
    ''' </summary>
    ''' <param name="pvVariant">Generic variant</param>
    ''' <returns>True if null-like or zero-length-string</returns>
    ''' <remarks>
    ''' Booleans are never null (so always returns False)
    ''' 
    ''' 5/17/2007 Initial Creation
    ''' 5/7/2009 moved to a "dumb dispostal" basUtilityMisc Base module
    ''' </remarks>
    Public Function fncNullOrZLSOrEmpty(ByVal pvVariant As Object) As Boolean
        On Error GoTo Err_Handler

        If IsNothing(pvVariant) Then Return True
        If IsDBNull(pvVariant) Then Return True
        ' old Access licence used vbEmpty also for Nothing - under NET, Nothing needs a return True 
        Select Case VarType(pvVariant)
            ' Class instances report VariantType.Object and are treated as empty. Arrays report
            ' Array and fall through to CStr.
            Case VariantType.Empty, VariantType.Null, VariantType.Object : Return True
        End Select
        ' CStr raises an error for values it cannot convert, such as arrays. The handler then
        ' reports them as empty. Booleans convert to "True"/"False", so they are never empty.
        If CStr(pvVariant) = "" Then Return True

        Return False
Exit_Function:
        Exit Function
Err_Handler:
        ' Any conversion failure counts as null-like.
        fncNullOrZLSOrEmpty = True
        Resume Exit_Function
    End Function
    Public Function fncReturnVersion() As String
        fncReturnVersion = My.Application.Info.Version.Major.ToString & "." &
            My.Application.Info.Version.Minor.ToString
    End Function

    Public Function fncGetOSVersion() As String
        ' this value will be used to update the activity log file
        Select Case Environment.OSVersion.Platform

            Case PlatformID.Win32S
                Return "Win 3.1"

            Case PlatformID.Win32Windows
                Select Case Environment.OSVersion.Version.Minor
                    Case 0 : Return "Win95"
                    Case 10 : Return "Win98"
                    Case 90 : Return "WinME"
                    Case Else : Return "Unknown"
                End Select

            Case PlatformID.Win32NT
                ' Unless the application manifest declares newer Windows support, .NET Framework
                ' reports 6.2 on Windows 8.1 and later, which lands in "Windows 8".
                Select Case Environment.OSVersion.Version.Major

                    Case 3 : Return "NT 3.51"
                    Case 4 : Return "NT 4.0"
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0 : Return "Win2000"
                            Case 1 : Return "WinXP"
                            Case 2 : Return "Win2003"
                            ' There is no space after "Unknown", for example "UnknownMicrosoft
                            ' Windows NT 5.3...".
                            Case Else : Return "Unknown" & Environment.OSVersion.ToString
                        End Select
                    ' vista is version 6.0 (not R2) -- WIN 7 is 6.1 - windows 8 = window server 2012 = nt6.2
                    Case 6
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0 : Return "Vista/Windows 2008 Server"
                            Case 1 : Return "Windows 7/Windows 7 SP1/Windows 2008 R2 Server"
                            Case 2 : Return "Windows 8/Windows Server 2012"
                            Case 3 : Return "Windows 8.1/Windows Server 2012 R2"
                            Case Else : Return "Unknown" & Environment.OSVersion.ToString
                        End Select
                    Case 10 : Return "Windows 10"
                    Case Else
                        Return "Unknown" & Environment.OSVersion.ToString
                End Select

            Case PlatformID.WinCE
                Return "Win CE"
        End Select

        Return "Unknown" & Environment.OSVersion.ToString

    End Function

    Public Function fncIsOffice64Bit(ByVal intAccessVersion As Integer) As Boolean
        Dim sValue As String = ""
        ' the following outlook keys were for Office 2016/2019 saerch for bitness if a newer version - 16 is 2016
        ' add the "bitness" value which will have vakues of "x86" or "x64" to denote the office bit values
        '       HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Outlook", 
        '       HKEY_LOCAL_MACHINE\Software\Wow6432Node\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Outlook", 
        '       IR Keys may not work for machines that have both 32 and 64 bit programs installed. Office 2016 Click to run
        '       probably includes both bit programs - need to monitor to see. Use Files of "Outlook.exe" for 64 bit
        ' and    "C:\Program Files (x86)\Microsoft Office\Office16\Outlook.exe" for 32 bit 
        Dim sOutlookBitnessKeyName As String
        Dim lOfficeVersion As Long
        Dim fRegistryKeyExists As Boolean
        subAppendToLog("Checking if Office is 64 bit with Office version " & intAccessVersion)
        Try
            ' Versions are tried newest first, from 17 down to 14, so the first readable Bitness
            ' key decides. intAccessVersion is only logged and does not select a key.
            For lOfficeVersion = 17 To 14 Step -1

                ' Example: for 16 this builds "...\Office\16.0\Outlook".
                sOutlookBitnessKeyName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Outlook"
                ' The decision rests on fRegistryKeyExists, not on the returned string. A
                ' value other than "x64" or "x86" moves on to the next version.
                fncReadRegistryValue_DotNetAdvanced(sOutlookBitnessKeyName, "Bitness", sValue, Nothing, fRegistryKeyExists)
                If fRegistryKeyExists Then
                    subAppendToLog("Outlook Key value sBV:" & sValue)
                    If sValue = "x64" Then
                        Return True
                    ElseIf sValue = "x86" Then
                        Return False
                    End If
                End If
            Next
            subAppendToLog("No Outlook BV1 found")

            For lOfficeVersion = 17 To 14 Step -1
                ' Same search under the 32-bit registry view, used only after no native key gave
                ' an answer.
                sOutlookBitnessKeyName = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Outlook"
                fncReadRegistryValue_DotNetAdvanced(sOutlookBitnessKeyName, "Bitness", sValue, Nothing, fRegistryKeyExists)
                If fRegistryKeyExists Then
                    subAppendToLog("Outlook Key value sBV:" & sValue)
                    If sValue = "x64" Then
                        Return True
                    ElseIf sValue = "x86" Then
                        Return False
                    End If
                End If
            Next
            subAppendToLog("No Outlook BV2 found")
            'now find an IR directory if no Outlook Bitness value was present 
            For lOfficeVersion = 16 To 14 Step -1
                ' C:\Program Files (x86)\Microsoft Office\Office16\Outlook.exe
                ' HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\16.0\Common\InstallRoot
                sOutlookBitnessKeyName =
                      "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Common\InstallRoot"
                ' Here any readable InstallRoot key decides. A key found under Wow6432Node, the
                ' 32-bit registry view, returns False, and one under the native path returns True.
                fncReadRegistryValue_DotNetAdvanced(sOutlookBitnessKeyName, "", "", Nothing, fRegistryKeyExists)
                If fRegistryKeyExists Then
                    subAppendToLog("32 bit IR Found Office " & lOfficeVersion.ToString)
                    Return False
                End If

                sOutlookBitnessKeyName = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & Format(lOfficeVersion, "0") & ".0\Common\InstallRoot"
                fncReadRegistryValue_DotNetAdvanced(sOutlookBitnessKeyName, "", "", Nothing, fRegistryKeyExists)
                If fRegistryKeyExists Then
                    subAppendToLog("64 bit IR Found Office " & lOfficeVersion.ToString)
                    Return True
                End If
                fncIsOffice64Bit = False

            Next
            ' Reaching here without a match leaves the result False.
            subAppendToLog("No Office IR found")
        Catch
            ' Any exception during the lookup is reported as not 64 bit.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fast extract of in memory variable value (of the form/equals sign)
    ''' </summary>
    ''' <param name="psVariableName">Variable name</param>
    ''' <param name="pvOriginalEntireINIFileText">In-Memory original copy of INI file</param>
    ''' <param name="pfRequireCRLFAtStartOfVariable">Force the CRLF at start of variable</param>
    ''' <param name="psDelimiterCharacterOtherThanCRLF">A single optional delimiter character of your choice
    ''' Extract stops at CRLF, Delimiter, or End of Array
    ''' </param>
    ''' <returns>Trimmed variable value as a string</returns>
    ''' <remarks>
    ''' 12/27/2008 Initial Creation
    ''' </remarks>
    Public Function fncExtractINIValueFromText(ByVal psVariableName As String,
                                           ByVal pvOriginalEntireINIFileText As Object,
                                           ByVal pfRequireCRLFAtStartOfVariable As Boolean,
                                           ByVal psDelimiterCharacterOtherThanCRLF As String) As String
        On Error GoTo Err_Handler

        ' error: if the INI text is null-like or a zero length string
        If fncNullOrZLSOrEmpty(pvOriginalEntireINIFileText) Then Return ""

        Dim sOriginalEntireINIFileText As String
        sOriginalEntireINIFileText = pvOriginalEntireINIFileText.ToString

        Dim lStartPosition As Int32
        ' Option Compare Text makes this test case-insensitive. A name at the very start of the
        ' text counts even when a preceding CRLF is required.
        If Left(sOriginalEntireINIFileText, Len(psVariableName)) = psVariableName Then
            lStartPosition = 1
        Else
            If pfRequireCRLFAtStartOfVariable Then
                ' the varible must be at the start of the line
                lStartPosition = InStr(1, sOriginalEntireINIFileText, vbCrLf & psVariableName, vbTextCompare)
                If lStartPosition = 0 Then Return ""
                ' Skip the CR and LF so that the position points at the first character of the
                ' name.
                lStartPosition += 2
            Else
                lStartPosition = InStr(1, sOriginalEntireINIFileText, psVariableName, vbTextCompare)
                If lStartPosition = 0 Then Return ""
            End If
        End If
        ' A match counts only where the name ends before a blank or an equals sign (or ends in
        ' one itself), so "CometPath" passes over a "CometPathOld=" line and looks further on.
        Do Until Right(psVariableName, 1) = "=" Or InStr(" =", Mid$(sOriginalEntireINIFileText, lStartPosition + Len(psVariableName), 1)) > 0
            lStartPosition = InStr(lStartPosition + 1, sOriginalEntireINIFileText, IIf(pfRequireCRLFAtStartOfVariable, vbCrLf, "") & psVariableName, vbTextCompare)
            If lStartPosition = 0 Then Return ""
            If pfRequireCRLFAtStartOfVariable Then lStartPosition += 2
        Loop
        ' move forward from the variable name to after, then skip any blanks and equals signs
        Dim lValueStartPosition As Int32 = lStartPosition + Len(psVariableName) + 0
        Dim sChar As String
        Dim lDelimiterPosition As Int32
        Dim lSubStringLength As Int32
        Dim sVariableValue As String
        Dim lEndPosition As Int32
        Dim lCRLFposition As Int32
        ' Worked example: for "DB = C:\a.mdb,ro" + CRLF with delimiter ",", the value starts at 6
        ' and ends at 13, so the length is 8 and the result is "C:\a.mdb".
        Do
            If lValueStartPosition > Len(sOriginalEntireINIFileText) Then Return ""
            sChar = Mid$(sOriginalEntireINIFileText, lValueStartPosition, 1)
            Select Case sChar
                Case ""
                    'error: variable not found or value is blank or all blanks
                    Return ""
                Case " ", "="
                    lValueStartPosition += 1
                Case vbCr, vbLf
                    'error: variable not found or value is blank or all blanks
                    Return ""
                Case Else
                    ' value to the right side of the equals has at least one non blank/equals character
                    Exit Do
            End Select
        Loop

        ' if there is a comma or other character delimiting the entry, find it
        ' allow for CRLF or End of Array as the final delimiter.  Length is non zero
        lEndPosition = Len(sOriginalEntireINIFileText)
        If psDelimiterCharacterOtherThanCRLF <> "" Then
            ' The search starts at the name, not the value. A delimiter at or before the value
            ' gives a zero or negative length below. A negative length raises an error, and the
            ' handler then returns "".
            lDelimiterPosition = _
                    InStr(lStartPosition, sOriginalEntireINIFileText, psDelimiterCharacterOtherThanCRLF, vbTextCompare)
            If lDelimiterPosition <> 0 Then
                lEndPosition = lDelimiterPosition - 1
            End If
        End If
        sChar = vbCr
        lCRLFposition = _
                InStr(lStartPosition, sOriginalEntireINIFileText, sChar, vbTextCompare)
        If lCRLFposition <> 0 Then
            If lCRLFposition < lEndPosition Then
                lEndPosition = lCRLFposition - 1
            End If
        End If
        sChar = vbLf
        lCRLFposition = _
                InStr(lStartPosition, sOriginalEntireINIFileText, sChar, vbTextCompare)
        ' LF is checked separately so that LF-only text also ends the value at the line break. The
        ' earliest of the delimiter, CR and LF wins.
        If lCRLFposition <> 0 Then
            If lCRLFposition < lEndPosition Then
                lEndPosition = lCRLFposition - 1
            End If
        End If

        ' End 0 only arises when the delimiter or line break is at position 1. The value then runs
        ' to the end of the text.
        If lEndPosition = 0 Then
            lSubStringLength = Len(sOriginalEntireINIFileText) - lValueStartPosition + 1
        Else
            lSubStringLength = lEndPosition - lValueStartPosition + 1
        End If
        ' Trim removes blanks left before the delimiter or the line end.
        sVariableValue = Trim(Mid(sOriginalEntireINIFileText, lValueStartPosition, lSubStringLength))

        Return sVariableValue
Exit_Function:
        Exit Function
Err_Handler:
        fncExtractINIValueFromText = ""
        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Open disk INI file and call Extract function
    ''' </summary>
    ''' <param name="psVariableName">Variable name</param>
    ''' <param name="psINIFileDPFE">Fully qualified INI file name</param>
    ''' <param name="pfRequireCRLFAtStartOfVariable">Force the CRLF at start of variable</param>
    ''' <param name="psDelimiterCharacterOtherThanACRLF">A single optional delimiter character of your choice
    ''' Extract stops at CRLF, Delimiter, or End of Array
    ''' </param>
    ''' <returns>Trimmed variable value as a string</returns>
    ''' <remarks>
    ''' 12/27/2008 Initial Creation
    ''' </remarks>
    Public Function fncExtractINIValueFromFile(ByVal psVariableName As String,
                                               ByVal psINIFileDPFE As String,
                                               ByVal pfRequireCRLFAtStartOfVariable As Boolean,
                                               ByVal psDelimiterCharacterOtherThanACRLF As String) As String
        On Error GoTo Err_Handler

        If psINIFileDPFE = "" Then Return ""
        If psVariableName = "" Then Return ""

        ' The file check must return exactly the "** SUCCESS **" sentinel. Option Compare Text
        ' makes the comparison case-insensitive.
        If fncDoesFileExist(psINIFileDPFE) <> "** SUCCESS **" Then
            ' error: the file does not exist
            Return ""
        End If

        ' open the input file - read in entire file
        Dim lHandle As Int32 = FreeFile()
        ' CInt(LOF) raises an error for files of 2 GB or more, and the handler then returns "".
        FileOpen(lHandle, psINIFileDPFE, OpenMode.Input)
        ' LTrim drops leading blanks so that a name on the first line still passes the
        ' start-of-text test in fncExtractINIValueFromText, which only looks at position 1.
        Dim sOriginalEntireINIFileText As String = LTrim(InputString(lHandle, CInt(LOF(lHandle))))
        FileClose(lHandle)

        Return fncExtractINIValueFromText(psVariableName, sOriginalEntireINIFileText, pfRequireCRLFAtStartOfVariable, _
                                          psDelimiterCharacterOtherThanACRLF)
Exit_Function:
        Exit Function
Err_Handler:
        fncExtractINIValueFromFile = ""
        ' A read that fails after the open still closes the file.
        FileClose(lHandle)
        Resume Exit_Function

    End Function

    ''' <summary>
    ''' Y/N Lookup Variable Yes Yes Test in Microsoft DOS/Windows compatible way
    ''' </summary>
    ''' <param name="pvValue">Generic Variant</param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' Lookup table is
    ''' Lookup values
    ''' Y        Yes     YES     1      True     T     -1   TRUE
    ''' TRUE  yes  true   y   equals Y
    ''' </remarks>
    Public Function fncIsYNLookupVariableYes(ByVal pvValue As Object) As Boolean
        On Error GoTo Err_Handler

        If fncNullOrZLSOrEmpty(pvValue) Then
            Return False
        End If

        ' A Boolean True gives "True" and the integer -1 gives "-1", so both count as yes.
        Dim sValue As String = pvValue.ToString
        ' Option Compare Text makes Select Case case-insensitive, so "yEs" matches. Surrounding
        ' spaces are not trimmed, so " Y" is False.
        Select Case sValue

            Case "Y", "Yes", "YES", "1", "True", "T", "-1", "TRUE", "true", "yes", "y" : Return True
                ' case "TRUE" handled  separately because lower case is not an error 08/03/2011
            Case "true" : Return True
            Case Else : Return False
        End Select

Exit_Function:
        Exit Function
Err_Handler:
        fncIsYNLookupVariableYes = False
        Resume Exit_Function
    End Function
    'http://stackoverflow.com/questions/376670/vb-net-get-command-line-arguments
    Public Function fncLookupCommandLineArgument(ByVal psArgument As String) As String
        ' for /D=database /U=
        If psArgument = "" Then Return "" 'throws an error eg.invalid number of arguments because following would try to find left(psArgument,0) - so stop it here!
        Try
            For Each arg In My.Application.CommandLineArgs
                '  my Application.  Startup Command Line Argument[/D=]
                If Left(arg, Len(psArgument)) = psArgument Then
                    Return Trim(Mid(arg, Len(psArgument) + 1))

                End If

            Next
            Return ""
        Catch ex As Exception
            ' On an exception, the exception text is returned as the value.
            fncLookupCommandLineArgument = ex.ToString
        End Try


    End Function
    Public Function fncNOT_TESTEDLookupCommandLineArgument(ByVal psCommandLineArgumentVariableName As String) As String
        Dim CommandLineArgumentValue = ""
        Try
            For Each s As String In My.Application.CommandLineArgs
                ' Unlike fncLookupCommandLineArgument, the last matching argument wins and the
                ' value is not trimmed.
                If s.ToLower.StartsWith(psCommandLineArgumentVariableName.ToLower) Then
                    CommandLineArgumentValue = s.Remove(0, psCommandLineArgumentVariableName.Length)
                End If
            Next
            Return CommandLineArgumentValue
        Catch e As Exception
            ' A Nothing name raises an error here and yields "".
            Return ""
        End Try

    End Function

    '----------------------------------------------------------------------------------
    ' Procedure    : fncNZ
    ' Created      : 2008/05/02
    '
    ' Raise error  : No
    '
    ' Purpose      : null-like values are replaced by the alternative value
    '                (DBNull if the alternative value is null-like too),
    '                non nulls pass through unchanged
    '
    ' Returns      : The own value or the alternative value
    '----------------------------------------------------------------------------------
    Public Function fncNZ(ByVal pvValue As Object, ByVal pvAlternativeValue As Object) As Object
        On Error GoTo Err_Handler

        ' A zero-length string counts as null-like, so "" is replaced too. False and 0 pass
        ' through unchanged.
        If fncNullOrZLSOrEmpty(pvValue) Then
            If fncNullOrZLSOrEmpty(pvAlternativeValue) Then
                Return System.DBNull.Value
            Else
                Return pvAlternativeValue
            End If
        Else
            Return pvValue
        End If

Exit_Function:
        Exit Function

Err_Handler:
        ' On any error the result is 0, not DBNull.
        fncNZ = 0
        Resume Exit_Function
    End Function


End Module
