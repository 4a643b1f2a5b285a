Option Compare Text
Option explicit on
Option strict on

Module basWhatVersionOfComet

#Region "Public Functions"
    ''' <summary>
    ''' Probes the Access open command for versions 17 down to 14 and returns the first one found,
    ''' with its exe path and bitness. Returns "** SUCCESS **", "No value of Access found" or the
    ''' error text.
    ''' </summary>
    Public Function fncLookupAccessVersionAndEXEFilespec(ByRef psPassbackAccessEXE_DPFE As String _
                                                         , ByRef pintPassbackAccessVersion As Integer _
                                                         , ByRef pfPassbackAccessIs64Bit As Boolean _
                                                         ) As String
        'NEW: 04-29-20
        'USAGE: From within CometRun.exe. The major value will be returned that is currently installed from 17 on down
        'until something is found.  If nothing found, an error is returned.

        'ON ENTRY:
        '   Called only for the administrator
        'ON Return:
        '  psPassbackAccessEXE_DPFE: "" if Access is not found
        '    pintPassbackAccessVersion: 0 = Access is not found

        Dim sRegistryAccessValue As String
        Dim sResult As String
        Dim bRegistryExists As Boolean = False
        Dim sFullKeyName As String = ""
        Dim sVariableName As String = ""
        Dim sPassbackStringValue As String = ""
        Dim lPassbackLong32 As Long
        Dim bFoundAccess As Boolean = False

        Try
            psPassbackAccessEXE_DPFE = ""
            pintPassbackAccessVersion = 0

            ' Counts down so the highest installed version wins.
            For iCtr As Integer = 17 To 14 Step -1

                sRegistryAccessValue = "HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Access.Application." _
                                    & iCtr & "\shell\open\command"
                ' The "" value name reads the key's default value, which holds the command line.
                sResult = fncReadRegistryValue_DotNetAdvanced(sRegistryAccessValue, "" _
                                                        , sPassbackStringValue, lPassbackLong32 _
                                                        , bRegistryExists)
                ' A key that exists is enough to count as found, even when its value cannot be
                ' read. In that case the exe path is "".
                If bRegistryExists Then
                    bFoundAccess = True
                    psPassbackAccessEXE_DPFE = fncExtractAccessEXEFilespec(sPassbackStringValue)
                    pintPassbackAccessVersion = iCtr

                    Exit For
                End If

            Next

            If Not bFoundAccess Then
                psPassbackAccessEXE_DPFE = ""
                pintPassbackAccessVersion = 0
                fncLookupAccessVersionAndEXEFilespec = "No value of Access found"
                Exit Function

            End If

            ' pfPassbackAccessIs64Bit is set only here, so on not-found or error it keeps whatever
            ' the caller passed in.
            Select Case pintPassbackAccessVersion
                Case 8, 9, 10, 11, 12
                    'These are assumed to be 32-Bit
                    pfPassbackAccessIs64Bit = False

                Case 14, 15, 16, 17, 18, 19
                    pfPassbackAccessIs64Bit = fncIsOffice64Bit(pintPassbackAccessVersion)

                Case Else
                    pfPassbackAccessIs64Bit = False

            End Select

            fncLookupAccessVersionAndEXEFilespec = "** SUCCESS **"

        Catch

            psPassbackAccessEXE_DPFE = ""
            pintPassbackAccessVersion = 0
            fncLookupAccessVersionAndEXEFilespec = Err.Description

        End Try

        'NEW: 02-04-20
        Exit Function

    End Function

    Public Sub subTest_fncLookupAccessVersionAndEXEFilespec()

        Dim sResult As String
        Dim sPassbackAccessEXE_DPFE As String = ""
        Dim iPassbackAccessVersion As Integer
        Dim fPassbackAccessIs64Bit As Boolean

        sResult = fncLookupAccessVersionAndEXEFilespec(sPassbackAccessEXE_DPFE, iPassbackAccessVersion _
                                           , fPassbackAccessIs64Bit)

        Debug.Print("Return:" & sResult)
        Debug.Print("psPassbackAccessEXE_DPFE:" & sPassbackAccessEXE_DPFE)
        Debug.Print("pintPassbackAccessVersion:" & iPassbackAccessVersion)
        Debug.Print("pfPassbackAccessIs64Bit:" & fPassbackAccessIs64Bit)

    End Sub

    ''' <summary>
    ''' Cuts a registry command line back to its exe path, keeping an opening quote and adding the
    ''' matching closing one.
    ''' </summary>
    Public Function fncExtractAccessEXEFilespec(ByVal psKeyValueWithSwitchesInValue As String) As String
        'NEW: 02-06-20

        Const ThisProcedure As String = "fncExtractAccessEXEFilespec"
        Dim psAccessEXEFilespec As String

        On Error GoTo PROC_ERR

        If psKeyValueWithSwitchesInValue = "" Then
            fncExtractAccessEXEFilespec = ""
            Exit Function
        End If

        'Note that the value from the registry frequently is blank when shown as (Default) in RegEdit.  This
        ' sheet doesn't have a default value of some type.

        'Typically the full line is shown as: "C:\Program Files (x86)\Microsoft Office\Office11\MSACCESS.EXE" "%1"
        'The next version could be like:  "x:\widget\some other apps\MSACCESS.EXE" "%1"

        'Could exist multiple .exe files referred to, so use the first

        Dim iPosOfEXE As Integer

        ' vbTextCompare also matches ".exe", and the first match is used. For
        ' "C:\Office11\MSACCESS.EXE" "%1" with its quotes, the match is at 22, Left keeps 25
        ' characters through the E, and a closing quote is added.
        iPosOfEXE = InStr(1, psKeyValueWithSwitchesInValue, ".EXE", vbTextCompare)
        If iPosOfEXE = 0 Then
            fncExtractAccessEXEFilespec = ""
            Exit Function
        End If

        'Get everything including the EXE so just remove everything after the .EXE in the key
        psAccessEXEFilespec = Left(psKeyValueWithSwitchesInValue, iPosOfEXE + 3)

        'If the leftmost character is a double quote then add another to the end, as appropriate
        If Left(psAccessEXEFilespec, 1) = Chr(34) Then
            'It starts with a double quote so add a final one
            psAccessEXEFilespec = psAccessEXEFilespec & Chr(34)
        End If

        fncExtractAccessEXEFilespec = psAccessEXEFilespec

PROC_EXIT:
        Exit Function

PROC_ERR:
        MsgBox(Err.Description & " in " & ThisProcedure)
        fncExtractAccessEXEFilespec = ""
        Resume PROC_EXIT

    End Function
#End Region

End Module
