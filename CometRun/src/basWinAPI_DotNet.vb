' Wraps small system queries for the rest of the program: the temp folder path, the host name, the
' Windows login name, a check of the primary screen width and a per-user setting store. Most
' functions trap their own errors and return a fallback instead of raising it: usually an empty
' string, or error text in place of the success marker. The functions share no state and can be
' called in any order.
Imports System.Net

Module basWinAPI_DotNet

    ''' <summary>
    ''' fncGetTempDrivePathBS()
    ''' </summary>
    Public Function fncGetTempDrivePathBS() As String
        On Error GoTo Err_Handler
        ' The returned path ends with a backslash, so callers can append a file name directly. Any
        ' failure yields an empty string instead.
        Return System.IO.Path.GetTempPath()

Exit_Function:
        Exit Function

Err_Handler:
        fncGetTempDrivePathBS = ""
        Resume Exit_Function
    End Function
    '----------------------------------------------------------------------------------
    ' Procedure    : fncNetworkComputerName
    ' Created      : 2015/08/28
    '----------------------------------------------------------------------------------
    Public Function fncNetworkComputerName() As String
        ' There is no error handler here, so a lookup failure is raised to the caller.
        Return Dns.GetHostName()
    End Function
    '----------------------------------------------------------------------------------
    ' Procedure    : fncGetNetworkLoginName
    ' Created      : 06/12/2013
    '----------------------------------------------------------------------------------
    '
    Public Function fncGetNetworkLoginName(ByVal pfStripOutDomainName As Boolean) As String
        On Error GoTo Err_Handler

        Dim sLoginName As String
        sLoginName = System.Security.Principal.WindowsIdentity.GetCurrent.Name

        If pfStripOutDomainName = False Then
            Return sLoginName
        End If

        Dim lPosn As Integer
        lPosn = InStr(sLoginName, "\")
        If lPosn = 0 Then
            Return sLoginName
        Else
            Return Mid(sLoginName, lPosn + 1)
        End If


Exit_Function:
        Exit Function

Err_Handler:
        ' The user sees a message box before the empty result is returned, so this path waits on
        ' the user.
        MsgBox("Can't get login name for activity log" & Err.Description)
        fncGetNetworkLoginName = ""
        Resume Exit_Function
    End Function
    ''' <summary>
    ''' Set variable lMinimumHorizontalResolution to 0 if not checking, 800 if checking
    ''' </summary>
    ''' <remarks>
    ''' This writes the message to a text file.
    ''' Need to note that you are dependent on the windows display settings!!!.
    ''' </remarks>
    Public Sub subExamineScreenWidth(ByRef lMinimumHorizontalResolution As Integer)
        On Error GoTo Err_Handler
        ' Both sizes are in pixels for the primary monitor at the current display settings.
        Dim lScreenHorizontalResolution As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim lScreenVerticalResolution As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim s As String = ""
        ' Any nonzero argument turns the check on, but the threshold is fixed at 800 whatever that
        ' value is. A width of 1024 writes nothing, while 640 builds the instructions. The ByRef
        ' argument is only read, so the caller's variable is never changed.
        If lMinimumHorizontalResolution <> 0 Then
            If lScreenHorizontalResolution < 800 Then
                s = s & "MESSAGE FROM BLUEHILL SYSTEMS SUPPORT" & vbCrLf
                s = s & "Your screen resolution is currently set at " & lScreenHorizontalResolution & "X" & lScreenVerticalResolution & ".  Comet screens will scroll off the screen. "
                s = s & "Your screen resolution must be at a minimum resolution of 800X600 (SVGA) to properly display Comet screens.  To set the screen resolution, " & vbCrLf
                s = s & "1. Press the START button and select Settings->Control Panel->Display. " & vbCrLf
                s = s & "2. Select the 'Settings' tab.  " & vbCrLf
                s = s & "3. Move the resolution slider to 800x600 resolution. " & vbCrLf
                s = s & "If the slider does not move there, select your monitor model in the advanced settings, and try again, or set your monitor type to the generic SVGA (800X600) setting." & vbCrLf
                s = s & "4. Move the slider to 800x600 resolution. " & vbCrLf
                s = s & "5. Press apply.  If your screen is scrambled, wait 10 seconds, and select 640X480.  A new monitor is required. " & vbCrLf
                s = s & "6. Press O.K." & vbCrLf
                s = s & "7. If your color setting is set at True Color (16 million colors) mode, and you cannot select 800X600, try setting the colors to High Color (65K) mode and then set the resolution to 800X600 mode. " & vbCrLf
                s = s & "8. If you still have difficulties, contact Bluehill Support at 555-0100, or support@bluehill.example" & vbCrLf
                ' Only a screen narrower than 800 pixels reaches this call.
                fncCreateTextFile("", s, True)
            End If
        End If

Exit_Function:
        Exit Sub
Err_Handler:
        ' The error is reported and swallowed, so the caller carries on.
        MsgBox(Err.Description & " in subExamineScreenWidth")
        Resume Exit_Function
    End Sub
    '----------------------------------------------------------------------------------
    ' Procedure    : fncSetRegistryKey
    '----------------------------------------------------------------------------------
    'Stores setting in a subkey under HKEY_CURRENT_USER\Software\VB and VBA Program Settings
    Public Function fncSetRegistryKey(ByRef psAppName As String, ByRef psCategory As String, ByRef psKeyName As String, ByRef psValue As String) As String
        On Error GoTo Err_Handler
        SaveSetting(psAppName, psCategory, psKeyName, psValue)
        ' Callers test for this exact marker, the same one fncExtractINIValueFromFile expects from
        ' fncDoesFileExist. On failure the error text with this function's name is returned
        ' instead.
        Return "** SUCCESS **"

Exit_Function:
        Exit Function
Err_Handler:
        fncSetRegistryKey = Err.Description & " in fncSetRegistryKey"
        Resume Exit_Function

    End Function

End Module
