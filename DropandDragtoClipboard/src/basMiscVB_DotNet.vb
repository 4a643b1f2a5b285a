Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices

Module basMiscVB_DotNet

    Public Function fncNullOrZLSOrEmpty(ByVal pvVariant As Object) As Boolean
        'LIKE ZLS FUNCTION WITHOUT ANY CONCERN ABOUT USER CONTEXT: IT ALWAYS ASSUMES a 0 LENGTH STRING IS
        ' THE SAME AS NULL OR EMPTY
        On Error GoTo ErrorHandler

        If IsNothing(pvVariant) Then Return True

        Select Case VarType(pvVariant)
            ' DBNull counts as Null here, and any reference type that VarType reports as Object
            ' also counts as empty, not only Nothing.
            Case VariantType.Empty, VariantType.Null, VariantType.Object
                Return True
        End Select

        'NOW CHECK FOR 0 LENGTH STRING
        If CStr(pvVariant) = "" Then Return True

        'NOT NULL OR EMPTY
        Return False

ExitProc:
        Exit Function
' Anything CStr cannot convert, such as an array, ends up here and counts as empty.
ErrorHandler:
        'IF HERE THEN VIRTUALLY EVERYTHING IS NULL OR EMPTY
        fncNullOrZLSOrEmpty = True
        Resume ExitProc
    End Function

    Public Function fncReturnVersion() As String

        Return My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString

    End Function

    Public Function fncGetOSVersion() As String

        Dim OSVersion As String = ""

        Select Case System.Environment.OSVersion.Platform

            Case System.PlatformID.Win32S

                OSVersion = "Win 3.1"

            Case System.PlatformID.Win32Windows

                Select Case System.Environment.OSVersion.Version.Minor

                    Case Is = 0
                        OSVersion = "Win95"
                    Case Is = 10
                        OSVersion = "Win98"
                    Case Is = 90
                        OSVersion = "WinME"
                    Case Else
                        OSVersion = "Unknown"

                End Select

            ' Without a manifest declaring later Windows, Windows 8.1 and later report 6.2, so
            ' they show as Win8 here, and major 10 shows as Unknown.
            Case System.PlatformID.Win32NT

                Select Case System.Environment.OSVersion.Version.Major

                    Case Is = 3
                        OSVersion = "NT 3.51"
                    Case Is = 4
                        OSVersion = "NT 4.0"
                    Case Is = 5
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case Is = 0
                                OSVersion = "Win2000"
                            Case Is = 1
                                OSVersion = "WinXP"
                            Case Is = 2
                                OSVersion = "Win2003"
                        End Select
                    Case Is = 6
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case Is = 0
                                OSVersion = "Vista/Win2008Server"
                            Case Is = 1
                                OSVersion = "Win7/Win2008Server R2"
                            Case Is = 2
                                OSVersion = "Win8/Win2012Server"
                            Case Is = 3
                                OSVersion = "Win8.1/Win2012Server R2"
                        End Select
                    Case Else
                        OSVersion = "Unknown"

                End Select

            Case System.PlatformID.WinCE

                OSVersion = "Win CE"

            Case Else


                OSVersion = "Unknown select case"

        End Select

        ' A major version of 5 or 6 with an unlisted minor leaves the string empty, so it falls
        ' through to this result.
        If OSVersion = "" Then Return "Unknown Version"
        Return OSVersion

    End Function

    Public Function fncIsOffice64Bit(ByVal byteAccessVersion As Byte) As Boolean

        ' For example, 16 opens SOFTWARE\Microsoft\Office\16.0\Outlook. A missing key means False,
        ' not 32-bit proven.
        Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Office\" & byteAccessVersion & ".0\Outlook", False)
        Dim OfficeBitVersion As String = ""

        ' Check that key exists and get the value
        Try

            If Key Is Nothing Then
                Return False
            End If
            ' A missing Bitness value returns Nothing, and ToString then throws, which the Catch
            ' turns into False.
            OfficeBitVersion = Key.GetValue("Bitness").ToString

            If OfficeBitVersion = "x64" Then Return True
            Return False

        Catch
            Return False
        Finally
            If Key IsNot Nothing Then Key.Close()
        End Try


    End Function

    Public Function fncExtractINIValueFromText(ByVal psVariableName As String, ByVal pvOriginalEntireINIFileText As Object, _
            ByVal pfRequireCRLFAtStartOfVariable As Boolean, ByVal psDelimiterCharacterOtherThanCRLF As String) As String

        On Error GoTo ErrHandler
        If fncNullOrZLSOrEmpty(pvOriginalEntireINIFileText) Then Return ""

        Dim sINIFileText As String
        sINIFileText = pvOriginalEntireINIFileText.ToString
        Dim byteVariableNameFirstLetterPosition As Integer
        'IF FILE JUST LOADED, USUALLY WILL BE ALREADY AT THE START
        If Left(sINIFileText, Len(psVariableName)) = psVariableName Then
            byteVariableNameFirstLetterPosition = 1
        Else 'IF NOT FILE JUST LOADED, THEN ASSUME IT COULD BE DEEPER IN THE FILE AND LOOK FOR CRLF
            If pfRequireCRLFAtStartOfVariable Then
                ' The match ignores case. The +2 below moves from the CR to the first letter of
                ' the name.
                byteVariableNameFirstLetterPosition = InStr(1, sINIFileText, vbCrLf & psVariableName, vbTextCompare)
                If byteVariableNameFirstLetterPosition = 0 Then Return ""
                'IF FOUND, THEN SKIP PAST THE CRLF
                byteVariableNameFirstLetterPosition = byteVariableNameFirstLetterPosition + 2
            Else
                byteVariableNameFirstLetterPosition = InStr(1, sINIFileText, psVariableName, vbTextCompare)
                If byteVariableNameFirstLetterPosition = 0 Then Return ""
            End If

        End If

        Dim charThisChar As String
        ' Worked example: with "Color = Red" & vbCrLf & "Size=4" and name "Size", the match lands
        ' at 14, data starts at 18, the "=" is skipped, and the value runs from 19 to the end:
        ' length 1, so "4".
        Dim byteFirstDataCharacterPosition As Integer = byteVariableNameFirstLetterPosition + Len(psVariableName) + 0
        Do
            ' Text ending right after the name or its "=" gives an empty value.
            If byteFirstDataCharacterPosition > Len(sINIFileText) Then Return ""
            charThisChar = Mid(sINIFileText, byteFirstDataCharacterPosition, 1)
            Select Case charThisChar
                Case ""
                    Return ""
                Case " ", "="
                    'STILL WITHIN HEADER:VARIABLE
                    byteFirstDataCharacterPosition = byteFirstDataCharacterPosition + 1

                Case vbCr, vbLf
                    'FOUND AN EMTPY VALUE: NIL AFTER VARIABLE:
                    Return ""
                Case Else
                    'INTO VALUE: EXIT AND PROCESS
                    Exit Do
            End Select
        Loop
        'GET ITS LAST POSSIBLE CHARACTER POSITION, AND THEN SEE IF THE NEXT CRLF IS EARLIER
        Dim byteDelimiterCharacterPosition As Integer
        Dim byteLastCharacterPosition As Integer = Len(sINIFileText)
        If psDelimiterCharacterOtherThanCRLF <> "" Then
            ' The custom delimiter is matched case-sensitively and is searched from the name
            ' onward, so the value stops just before its first occurrence.
            byteDelimiterCharacterPosition = InStr(byteVariableNameFirstLetterPosition, sINIFileText, psDelimiterCharacterOtherThanCRLF, CompareMethod.Binary)
            If byteDelimiterCharacterPosition <> 0 Then
                byteLastCharacterPosition = byteDelimiterCharacterPosition - 1
            End If
        End If
        charThisChar = vbCr
        ' Whichever of CR, LF or the delimiter comes first ends the value.
        byteDelimiterCharacterPosition = InStr(byteVariableNameFirstLetterPosition, sINIFileText, charThisChar, CompareMethod.Binary)
        If byteDelimiterCharacterPosition <> 0 Then
            If byteDelimiterCharacterPosition < byteLastCharacterPosition Then
                byteLastCharacterPosition = byteDelimiterCharacterPosition - 1
            End If
        End If
        charThisChar = vbLf
        byteDelimiterCharacterPosition = InStr(byteVariableNameFirstLetterPosition, sINIFileText, charThisChar, CompareMethod.Binary)
        If byteDelimiterCharacterPosition <> 0 Then
            If byteDelimiterCharacterPosition < byteLastCharacterPosition Then
                byteLastCharacterPosition = byteDelimiterCharacterPosition - 1
            End If
        End If

        'COMPUTE LENGTH:
        Dim byteLength As Integer
        If byteLastCharacterPosition = 0 Then
            byteLength = Len(sINIFileText) - byteFirstDataCharacterPosition + 1
        Else
            byteLength = byteLastCharacterPosition - byteFirstDataCharacterPosition + 1
        End If
        'NOW GET THE VALUE: I USED TO USE THE FULLY CONTINUOUS ZLS, BUT THAT REQUIRED KEEPING TRACK OF THE RECORDSET
        ' THROUGHOUT THE PROGRAM:THAT'S SOMETIMES OK, BUT I USED IT IN A PROGRAM WITH SUB VARIABLE DATASTRUCTURES WHERE
        ' IT WAS HARD TO DO SO. THIS IS A LITTLE BIT OF A PENALTY BETWEEN CLOSED AND OPEN DB (LIKE THE ZLS FIND IS) BUT
        'WORTH IT OTHER THAN THAT
        Dim sValue As String = Trim(Mid(sINIFileText, byteFirstDataCharacterPosition, byteLength))
        Return sValue

ExitProc:
        Exit Function
ErrHandler:
        fncExtractINIValueFromText = ""
        Resume ExitProc

    End Function

    Public Function fncExtractINIValueFromFile(ByVal psVariableName As String, ByVal psINIFileDPFE As String, _
            ByVal pfRequireCRLFAtStartOfVariable As Boolean, ByVal psDelimiterCharacterOtherThanACRLF As String) As String

        On Error GoTo ErrHandler

        If psINIFileDPFE = "" Then Return ""
        If psVariableName = "" Then Return ""

        ' The code only proceeds when this call returns exactly this string.
        If fncDoesFileExist(psINIFileDPFE) <> "** SUCCESS **" Then Return ""

        'ADAPTED FROM MISCFUNCTIONS
        Dim byteFileNumber As Integer = FreeFile()

        FileOpen(byteFileNumber, psINIFileDPFE, OpenMode.Input)
        ' Leading whitespace is trimmed so a name on the first line still matches the
        ' start-of-text check.
        Dim sINIFileText As String = LTrim(InputString(byteFileNumber, CInt(LOF(byteFileNumber))))
        FileClose(byteFileNumber)

        Dim sValue As String = fncExtractINIValueFromText(psVariableName, sINIFileText, _
                        pfRequireCRLFAtStartOfVariable, psDelimiterCharacterOtherThanACRLF)
        Return sValue

ExitProc:
        Exit Function
ErrHandler:
        fncExtractINIValueFromFile = ""
        ' A read that fails after the open still closes the file.
        FileClose(byteFileNumber)
        Resume ExitProc

    End Function


    Public Function fncIsYNLookupVariableYes(ByVal pvValue As Object) As Boolean
        'LOOKS FOR ANY OF THE MANY INDICATORS OF "YES" USED ANYWHERE:

        On Error GoTo ErrHandler
        If fncNullOrZLSOrEmpty(pvValue) Then Return False

        Dim sValue As String = pvValue.ToString
        Select Case sValue
            ' The match is exact and case-sensitive: "yEs" or "Yes " give False. Boolean True and
            ' the integer -1 match through ToString.
            Case "Y", "Yes", "YES", "1", "True", "T", "-1", "TRUE", "true", "yes", "y"
                Return True
        End Select
        Return False

ExitProc:
        Exit Function
ErrHandler:
        fncIsYNLookupVariableYes = False
        Resume ExitProc

    End Function

    Public Function fncNZ(ByVal pvValue As Object, ByVal pvAlternativeValue As Object) As Object
        'RETURNS NEW VALUE IF PASSED VALUE IS NULL_EMPTY_OR ZLS:

        On Error GoTo ErrorHandler

        If fncNullOrZLSOrEmpty(pvValue) Then
            If fncNullOrZLSOrEmpty(pvAlternativeValue) Then
                ' When both values are empty, DBNull is returned, not Nothing. An empty-string
                ' fallback also gives DBNull.
                Return DBNull.Value
            End If
            Return pvAlternativeValue
        End If
        Return pvValue

ExitProc:
        Exit Function
ErrorHandler:
        ' On any error the result is 0, not DBNull.
        fncNZ = 0
        Resume ExitProc

    End Function


End Module
