' Reads values from the Windows registry in three ways, each passing the value back by reference
' and reporting the outcome as the string "** SUCCESS **" or an error message. The Advanced reader
' splits a full path into hive and subkey, maps the hive name to a root RegistryKey, opens the
' subkey read-only and closes it in Finally. The test sub drives that reader with one fixed key.
' Two further routines open keys for writing and halt at a Stop statement along the way. Option
' Compare Text makes the text comparisons here, including the hive Select Case, case-insensitive.
Option Compare Text
Option explicit on
Option strict on

Module basRegistry_DotNet

    ''' <summary>
    ''' Joins hive and subkey into one path and reads a named value with
    ''' My.Computer.Registry.GetValue, returning it as text; the status goes to the ByRef argument
    ''' and the function returns "" on failure.
    ''' </summary>
    Public Function fncReadRegistryValue_OldCodeWithDotNetUpdate(ByVal sHiveName As String _
                                                                 , ByVal sSubKeyOrSection As String _
                                                                 , ByVal sVariableName As String _
                                                                 , ByVal sValueType As String _
                                                                 , ByRef passbacksErrorMessageReturnsSUCCESS As String _
                                                                 ) As String

        ' Reads a registry value from the hive and subkey given

        Dim sFullKeyName As String = ""

        Try

            ' Ensures exactly one separator follows the hive, so "HKEY_CURRENT_USER" becomes
            ' "HKEY_CURRENT_USER\" while an input already ending in a backslash is kept.
            If Right(sHiveName, 1) <> "\" Then
                sFullKeyName = sHiveName & "\"
            Else
                sFullKeyName = sHiveName    'we already have a trailing backslash
            End If

            ' Subkeys of length 0 or 1 are not appended, and a leading backslash is dropped, so
            ' "\Software\X" and "Software\X" both give "HKEY_CURRENT_USER\Software\X".
            If Len(sSubKeyOrSection) > 1 Then
                If Left(sSubKeyOrSection, 1) = "\" Then
                    sFullKeyName = sFullKeyName & Mid(sSubKeyOrSection, 2)
                Else
                    sFullKeyName = sFullKeyName & sSubKeyOrSection
                End If
            End If

            ' GetValue yields Nothing when the key or the value is missing, and ToString on
            ' Nothing throws, so a missing entry lands in the Catch with an empty result.
            fncReadRegistryValue_OldCodeWithDotNetUpdate = My.Computer.Registry.GetValue(sFullKeyName, sVariableName, Nothing).ToString
            passbacksErrorMessageReturnsSUCCESS = "** SUCCESS **"

        Catch ex As Exception

            passbacksErrorMessageReturnsSUCCESS = ex.Message

            fncReadRegistryValue_OldCodeWithDotNetUpdate = ""

        End Try

        Exit Function

    End Function

    ''' <summary>
    ''' Reads one value from an already complete key path and passes it back as text and, when
    ''' numeric, as a Long; the return value is the status string.
    ''' </summary>
    Public Function fncReadRegistryValue_DotNetBasic(ByVal sFullRegistryName As String _
                                                     , ByVal sVariableName As String _
                                                     , ByRef passbackStringValue As String _
                                                     , ByRef passbackLongValue32Bit As Long _
                                                     ) As String

        passbackStringValue = ""

        Try
            Dim sTheValue As String
            ' The "" default makes a missing value read as an empty string, while a missing key
            ' still returns Nothing, which is handled just below.
            Dim oRegVal As Object = My.Computer.Registry.GetValue(sFullRegistryName, sVariableName, "")
            If IsNothing(oRegVal) Then
                sTheValue = ""
            Else
                sTheValue = oRegVal.ToString
            End If

            ' For example "42" gives 42 and "abc" gives 0; numeric text outside the Long range
            ' makes CLng throw, and the Catch clears both outputs.
            If IsNumeric(sTheValue) Then
                passbackStringValue = sTheValue
                passbackLongValue32Bit = CLng(passbackStringValue)
            Else
                passbackStringValue = sTheValue
                passbackLongValue32Bit = 0
            End If

            fncReadRegistryValue_DotNetBasic = "** SUCCESS **"

        Catch ex As Exception

            fncReadRegistryValue_DotNetBasic = ex.Message
            passbackStringValue = ""
            passbackLongValue32Bit = 0

        End Try


        Exit Function

    End Function

    ''' <summary>
    ''' Uses Microsoft.Win32 directly so that a missing key is told apart through
    ''' pfPassbackRegistryExists; fncLookupAccessVersionAndEXEFilespec relies on that flag to probe
    ''' Access versions.
    ''' </summary>
    Public Function fncReadRegistryValue_DotNetAdvanced(ByVal sFullKeyName As String _
                                                        , ByVal sVariableName As String _
                                                        , ByRef passbackStringValue As String _
                                                        , ByRef passbackLongValue32Bit As Long _
                                                        , ByRef pfPassbackRegistryExists As Boolean _
                                                        ) As String

        Const ThisProcedure As String = "ReadRegistry_fnc"
        'NEW: 02-22-17

        passbackStringValue = ""


        If sFullKeyName = "" Then
            fncReadRegistryValue_DotNetAdvanced = "ZLS sFullKeyName passed to fncReadRegistryValue_DotNetAdvanced"
            passbackStringValue = ""
            passbackLongValue32Bit = 0
            pfPassbackRegistryExists = False
            Exit Function

        End If

        ' The path is split at its first backslash, so "HKEY_LOCAL_MACHINE\SOFTWARE\Classes" gives
        ' hive "HKEY_LOCAL_MACHINE" and subkey "SOFTWARE\Classes".
        Dim iPosOfSlash As Integer = InStr(sFullKeyName, "\")
        If iPosOfSlash = 0 Then
            fncReadRegistryValue_DotNetAdvanced = "Can't find a backslash in sFullKeyName in fncReadRegistryValue_DotNetAdvanced:" & sFullKeyName
            passbackStringValue = ""
            passbackLongValue32Bit = 0
            pfPassbackRegistryExists = False
            Exit Function

        End If

        Dim sHiveName As String = Left(sFullKeyName, iPosOfSlash - 1)
        Dim sSubKey As String = Mid(sFullKeyName, iPosOfSlash + 1)
        If sSubKey = "" Then
            fncReadRegistryValue_DotNetAdvanced = "No subkey value after slash in fncReadRegistryValue_DotNetAdvanced:" & sFullKeyName
            passbackStringValue = ""
            passbackLongValue32Bit = 0
            pfPassbackRegistryExists = False
            Exit Function

        End If

        Dim oRoot As Microsoft.Win32.RegistryKey
        ' Three spellings are accepted for each hive, and under Option Compare Text the match
        ' ignores case, so "localmachine" also selects LocalMachine.
        Select Case sHiveName
            Case "HKEY_LOCAL_MACHINE", "LOCAL_MACHINE", "LocalMachine"
                oRoot = Microsoft.Win32.Registry.LocalMachine
            Case "HKEY_CURRENT_USER", "CURRENT_USER", "CurrentUser"
                oRoot = Microsoft.Win32.Registry.CurrentUser
            Case "HKEY_CURRENT_CONFIG", "CURRENT_CONFIG", "CurrentConfig"
                oRoot = Microsoft.Win32.Registry.CurrentConfig
            Case "HKEY_CLASSES_ROOT", "CLASSES_ROOT", "ClassesRoot"
                oRoot = Microsoft.Win32.Registry.ClassesRoot
            Case "HKEY_USERS", "USERS", "Users"
                oRoot = Microsoft.Win32.Registry.Users
            Case Else
                fncReadRegistryValue_DotNetAdvanced = "Invalid Hive passed to fncReadRegistryValue_DotNetAdvanced: " & sHiveName
                passbackStringValue = ""
                passbackLongValue32Bit = 0
                pfPassbackRegistryExists = False
                Exit Function

        End Select

        Dim oKey As Microsoft.Win32.RegistryKey
        Dim sTheValue As String

        Try

            ' Opened read-only. OpenSubKey returns Nothing rather than throwing when the subkey is
            ' absent, which leads to the not-found branch.
            oKey = oRoot.OpenSubKey(sSubKey, False)
            If IsNothing(oKey) Then
                pfPassbackRegistryExists = False
                sTheValue = ""
                passbackStringValue = ""
                passbackLongValue32Bit = 0
                fncReadRegistryValue_DotNetAdvanced = "Key does not exist: Hive=" & sHiveName & " Subkey=" & sSubKey
            Else

                ' The flag is set once the key opens and before the value is read, so it reports
                ' the key's presence even if reading the value then ends in the Catch.
                pfPassbackRegistryExists = True

                ' An empty sVariableName reads the key's default (unnamed) value, as the test sub
                ' and the Access lookup do.
                sTheValue = oKey.GetValue(sVariableName).ToString
                passbackStringValue = sTheValue
                If IsNumeric(sTheValue) Then
                    passbackLongValue32Bit = CLng(passbackStringValue)
                Else
                    passbackLongValue32Bit = 0
                End If
                fncReadRegistryValue_DotNetAdvanced = "** SUCCESS **"
            End If

        Catch ex As Exception

            fncReadRegistryValue_DotNetAdvanced = ex.Message

            passbackStringValue = ""
            passbackLongValue32Bit = 0


            ' Returning from the Catch still runs Finally, so an opened key is closed on this path
            ' too.
            Exit Function

        Finally
            If Not IsNothing(oKey) Then oKey.Close()
        End Try

    End Function

    ''' <summary>
    ''' Prints each output of the Advanced reader for the default value of one fixed
    ''' HKEY_LOCAL_MACHINE key.
    ''' </summary>
    Public Sub subTestfncReadRegistryValue_DotNet()

        Dim sPassbackStringValue As String = ""
        Dim lPassbackLong32 As Long
        Dim bRtnExists As Boolean
        Dim sFullKeyName As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Access.Application.11\shell\open\command"
        Dim sVariableName As String = ""
        Dim sResult As String

        sResult = fncReadRegistryValue_DotNetAdvanced(sFullKeyName, sVariableName, sPassbackStringValue, lPassbackLong32, bRtnExists)
        Debug.Print("Result:" & sResult)
        Debug.Print("StringValue:" & sPassbackStringValue)
        Debug.Print("Long:" & lPassbackLong32)
        Debug.Print("Value Exists:" & bRtnExists)

    End Sub

    ''' <summary>
    ''' Opens a fixed HKEY_CURRENT_USER subkey for writing, creates it when OpenSubKey returns
    ''' Nothing, then closes it; Stop breaks into the debugger first.
    ''' </summary>
    Public Function fncCreateRegistryValueUNFINISHED() As String

        Dim objUserApp As Microsoft.Win32.RegistryKey

        Stop
        Try

            ' Create a subkey on HKEY_CURRENT_USER
            objUserApp = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\TestApp\\1.0", True)
            If objUserApp Is Nothing Then
                objUserApp = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\TestApp\\1.0")
            End If
            objUserApp.Close()

            fncCreateRegistryValueUNFINISHED = "** SUCCESS **"

        Catch ex As Exception

            fncCreateRegistryValueUNFINISHED = Err.Description

        End Try

    End Function

    ''' <summary>
    ''' Opens the given path under HKEY_LOCAL_MACHINE for writing and sets its "Start" value to 4,
    ''' halting at Stop in between; the key is closed in Finally.
    ''' </summary>
    Public Function fncSetRegistryValueUNFINISHED(ByVal sFullRegistryName As String) As String

        Dim oSetRoot As Microsoft.Win32.RegistryKey
        oSetRoot = Microsoft.Win32.Registry.LocalMachine

        Dim oSetKey As Microsoft.Win32.RegistryKey

        Try
            oSetKey = oSetRoot.OpenSubKey(sFullRegistryName, True)
            Stop
            ' Change the value (opened in read/write mode), true
            ' allows to write on the key
            oSetKey.SetValue("Start", 4)

            fncSetRegistryValueUNFINISHED = "** SUCCESS **"

        Catch ex As Exception

            fncSetRegistryValueUNFINISHED = ex.Message

        Finally
            If Not IsNothing(oSetKey) Then oSetKey.Close()
        End Try

    End Function

End Module
