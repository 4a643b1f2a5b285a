Option Compare Text

Imports CometRun.basDosFilefunctions_DotNet
Imports CometRun.basMiscVB_DotNet
Imports CometRun.basWinAPI_DotNet
Imports System.IO

''' <summary>
''' Launcher logic. State is kept in module fields shared by all routines. The settings readers fill
''' them, the subSetVersionVariables routines derive file names and the launch command from them,
''' and subUpdateComet and the launch steps use the results, so that order must be kept.
''' </summary>
Module basMain
    ''' <summary>
    ''' Helper functions return this exact text on success; any other return value is an error
    ''' message for the log.
    ''' </summary>
    Public Const SUCCESS As String = "** SUCCESS **"
    ''' <summary>
    ''' Loader file names, without extension, that select the multi-user launch when single launch
    ''' mode is on.
    ''' </summary>
    Public Const gconstWTSDirectorFilename1 = "WTSDirector"
    Public Const gconstWTSDirectorFilename2 = "CometForRDS"
    Public Const gconstWTSDirectorFilename3 = "CometRDS"
    Public Const gconstWTSDirectorFilename4 = "CometMultiUser"
    Public Const gconstWTSDirectorFilename5 = "MultiUserComet"
    ''' <summary>
    ''' Timestamp for per-launch frontend names. It has 14 digits of date and time to the second,
    ''' then up to two digits of fractions. FF drops trailing zeros, so the text is 14 to 16
    ''' characters long, and the same user launching twice within one hundredth of a second gets the
    ''' same name.
    ''' </summary>
    Public Const conDateFormat As String = "yyyyMMddHHmmssFF"
    '************************************************************************************************************************
    'Name:     	Module basMain Constants
    'Purpose:  	Contains constants set up for this application
    '
    'Modification history
    '2017-03-15 Fixed bug in startup of .net openshortcut process because the version string changed
    '2015-05-03 Copy MDE frontend mode removed since security vulnerability is fixed
    '
    '***End of Comet Standard Module Header
    Private Const confrmAboutTimerInterval = 1000
    ''' <summary>
    ''' In bytes. The log divides by 1000000, so this shows as 300 MB.
    ''' </summary>
    Private Const conlDefaultMaximumFileSizeBeforeReplacement As Long = 300000000
    Public gsLogMessages As String  'cumulative version of the log name override
    Public gfStopLoadCondition As Boolean    'Normal load of FE and BE file not possible
    Public gsLoaderLogFileDPFE As String '2010-11-28
    Public gsDPFEOfTextINIFile As String
    Private msCometFrontendFE As String
    Private msCometFrontendExtension As String
    Private msCometLaunchShortcut As String
    Private msCometClientRootDP_BS As String
    Private msCometServerRootDP_BS As String
    Private msCometFinalClientFrontendDPFE As String
    Private msCometFrontendF As String
    Private msCometFrontendLockFileDPFE As String
    Private msCometLockFileExtension As String
    Private mfExitWithoutLaunch As Boolean

    Private msLoaderDPFE As String
    Private msLoaderFilenameF As String
    Private msLoaderFilenameFE As String

    Private msDPFEOfCurrentVersionFile As String
    Private mbyteAccessVersion As Integer
    Private msDPFEOfMSACCESSEXE As String
    Private mfUseAutomaticUpdateProcess As Boolean
    Private mfPromptForUpdate As Boolean
    Private mfWTSDirectorMode As Boolean
    Private mfDisableLockFileWarning As Boolean
    Private mfInternetTrialMode As Boolean
    Private msOverrideAppFilename As String
    Private msOverrideAccessEXELocation As String 'set to override the location of Access EXE
    Private mfIgnoreWorkgroupFile As Boolean
    Private mlMaxFrontendFileSizeBeforeAutoReplacement As Long
    Private msCurrentUserLoginNameNoDomain As String
    Private msCometFinalClientFrontendF As String
    Private msCometFinalClientFrontendFE As String
    Private msCometFinalClientLockfileDPFE As String

    Private xxxUselessEndOfDeclarationVariablexxx As String '16 character limitation
    ''' <summary>
    ''' Entry point. The launch mode comes from Comet.ini in the loader's own folder: multi-copy,
    ''' unless Comet.ini exists and sets Single Comet Launch Mode to yes. Single mode then splits by
    ''' loader file name into the multi-user director or the single-user launch. A runtime error
    ''' shows a message box and ends Main without launching.
    ''' </summary>
    Public Sub Main()
        '************************************************************************************************************************
        'PURPOSE:  This startup module is used to autoexec the launch of the Comet application frontend file
        '
        'Modification history
        '2019-03-29 Comment out call to updater process, already commented out but improve error handling here
        '2017-03-15 Fixed bug in startup of .net openshortcut because the version string changed
        '2015-10-26 Fixed subMultiCopyCometLaunch code
        '***End of Comet Standard Main Header

        Dim Result As String
        Dim lfIsMultiCopyLaunch As Boolean = True
        Dim liDaysSinceFoldersCleaned As Long = 3 'default 2011-10-04


        On Error GoTo ERR_HANDLER
        ' This is logged before msLoaderDPFE is set, so subAppendToLog looks up the assembly path
        ' itself for the first entry.
        subAppendToLog("Starting Main " + Format(Now(), "yyyy-MMM-dd HH:mm:ss"))
        gfStopLoadCondition = False
        mfExitWithoutLaunch = False
        '6.02.04 get the name of the app without the extension
        msLoaderDPFE = System.Reflection.Assembly.GetExecutingAssembly().Location
        msCometClientRootDP_BS = Path.GetDirectoryName(msLoaderDPFE)
        ' Paths below are built by plain concatenation, so the root must end in a backslash.
        If Right(msCometClientRootDP_BS, 1) <> "\" Then
            msCometClientRootDP_BS = msCometClientRootDP_BS & "\"
        End If
        msLoaderFilenameFE = Path.GetFileName(msLoaderDPFE)
        msLoaderFilenameF = Path.GetFileNameWithoutExtension(msLoaderDPFE)
        msCurrentUserLoginNameNoDomain = fncGetNetworkLoginName(True)


        ' An empty login name becomes "UNKNOWN". Every user whose name cannot be read then shares
        ' the same per-user files, such as UNKNOWN_INI.mdb.
        If msCurrentUserLoginNameNoDomain = "" Then
            msCurrentUserLoginNameNoDomain = "UNKNOWN"
        End If

        ' Comet.ini applies to all users of this folder, and CometRun.ini is the shipped default.
        ' When Comet.ini is absent it is seeded from CometRun.ini, so the copied defaults decide
        ' the launch mode below.
        Dim lsDPFEOfNonDefaultSettingsFile As String = msCometClientRootDP_BS & "Comet.ini"
        Dim lsShortINIFile As String = msCometClientRootDP_BS & "CometRun.ini"
        'If the all-user settings file is missing, create it from the default launcher settings file
        If fncDoesFileExist(lsDPFEOfNonDefaultSettingsFile) <> SUCCESS Then
            If fncDoesFileExist(lsShortINIFile) = SUCCESS Then
                Result = basDosFilefunctions_DotNet.fncDosFileCopy(lsShortINIFile, lsDPFEOfNonDefaultSettingsFile, True)
                If Result <> SUCCESS Then
                    lfIsMultiCopyLaunch = False
                End If
            End If
        End If


        '-----First decide which version of the code to use

        If fncDoesFileExist(lsDPFEOfNonDefaultSettingsFile) = SUCCESS Then
            ' Only a yes value selects single launch; a missing or blank setting keeps multi-copy
            ' mode.
            If fncIsYNLookupVariableYes(fncExtractINIValueFromFile("Single Comet Launch Mode=", lsDPFEOfNonDefaultSettingsFile, True, "")) = True Then
                lfIsMultiCopyLaunch = False
            Else
                lfIsMultiCopyLaunch = True
            End If

            'Delete temp files older than n days, specified in the startup text file
            Dim lvDaysToKeepTempFiles As String = fncExtractINIValueFromFile("Days to Keep Temp Files=", lsDPFEOfNonDefaultSettingsFile, True, "")
            ' A blank or non-numeric value keeps the default of 3 days. CLng rounds decimals, so
            ' "2.6" gives 3.
            If Not fncNullOrZLSOrEmpty(lvDaysToKeepTempFiles) Then
                If IsNumeric(lvDaysToKeepTempFiles) Then
                    liDaysSinceFoldersCleaned = CLng(lvDaysToKeepTempFiles)
                End If
            End If
        Else
            lfIsMultiCopyLaunch = True
        End If

        ' Old frontend copies are cleared only in multi-copy mode, where every launch leaves a new
        ' timestamped file behind.
        If lfIsMultiCopyLaunch = True Then
            subAppendToLog("Deleting temp files older than " & liDaysSinceFoldersCleaned & " days.")
            Result = fncDeleteOldFrontendFiles(msCometClientRootDP_BS, liDaysSinceFoldersCleaned)

            subAppendToLog("Starting Multi-Copy Launch")
            subMultiCopyCometLaunch()
        Else
            ' Option Compare Text makes this Select Case ignore case, so a loader named
            ' cometrds.exe still takes the multi-user path. Any other name takes the single-user
            ' path, including the per-user copies made by subWTSDirector.
            Select Case msLoaderFilenameF
                Case gconstWTSDirectorFilename1, gconstWTSDirectorFilename2, gconstWTSDirectorFilename3, gconstWTSDirectorFilename4, gconstWTSDirectorFilename5
                    ' Log names follow the loader name: CometRDS.exe logs to
                    ' CometRDSLogFile_MultiUser.txt, and Sales.exe logs to SalesLogFile.txt.
                    gsLoaderLogFileDPFE = msCometClientRootDP_BS & msLoaderFilenameF & "LogFile_MultiUser.txt"
                    subAppendToLog("Starting Multi-user Launch")
                    mfWTSDirectorMode = True
                    subWTSDirector()
                Case Else
                    gsLoaderLogFileDPFE = msCometClientRootDP_BS & msLoaderFilenameF & "LogFile.txt"
                    subAppendToLog("Launching Comet for Single User")
                    mfWTSDirectorMode = False
                    subOldCometLaunch()
            End Select
        End If

        ' The whole cumulative log is written once, after all launch work, together with the stop
        ' flag.
        fncCreateTextFile(gsLoaderLogFileDPFE, gsLogMessages, gfStopLoadCondition)

        'NOTE   'need this to force the form to load the timer control

        frmAbout.Timer1.Interval = confrmAboutTimerInterval
        ' The interval is in milliseconds, so the splash timer fires once a second.
        frmAbout.Timer1.Enabled = True

EXIT_SUB:
        Exit Sub
ERR_HANDLER:
        MsgBox(Err.Description, vbExclamation, "Error with Comet launch")
        Resume EXIT_SUB

    End Sub

    ''' <summary>
    ''' Multi-copy launch. It reads the settings, builds a timestamped local frontend name, always
    ''' copies the current server frontend to it, then starts Access. Every early Exit Sub sets
    ''' gfStopLoadCondition and skips the launch.
    ''' </summary>
    Public Sub subMultiCopyCometLaunch()
        '************************************************************************************************************************
        'PURPOSE:  Launch version of Comet that copies the front-end file to the local disk and versions it
        '
        'Modification history
        '2016-02-22 Check for Comet.ini file in the app's install directory, if found, use that for App filespec
        '2013-11-17 Prevent install path shortcut launch, admin install not supported any more
        '2010-09-21 Renamed from Test version of Multi-copy startup from main program to subMultiCopyCometLaunch
        '2010-10-27 File name comparison in determine whether Run.mde file must be copied to local has a bug; fixed
        '2010-11-03 fix2fncCheckFileAccessibility logic for local versioning, eliminate rename step; use .text file
        '2010-11-25 'force the copy of the frontend file in multi-copy mode
        '2011-08-26 Only copy the latest files from the local update directory down to local PC, no options for NTFS compression or security
        '2011-09-14 Add Max Frontend File Size Before Replacement as an override for frontend replacement; and Auto-Replace= any time
        '2011-09-19 No longer hide the splash screen since otherwise a call from the outside won't end the app
        '2011-12-09 Fix bug with multicopy launch
        '2012-01-09 more alterations to work with new naming conventions
        '2012-06-01 No -Update subdirectory needed, always just put CurrentVersion.Text in the main Comet directory; fixed code accordingly
        '2012-09-28 Add error handling in case fncSetRegistry fails
        '2013-04-05 For future, warn user if attempting to use Install folder as the location for Comet
        '2014-03-21 Lockfile exists when you update in multi-copy mode, you need the ability to clear the message and close Comet. fixed
        '2014-11-05 Subroutine now works when the main Comet front-end file, typically zMasterFile9, is locked.

        '***End of Comet Standard Main Header
        Dim liShellReturnID As Integer
        Dim FileCopySettings As String
        Dim lsDPFEOfNonDefaultSettingsFile As String '2012-08-26

        On Error GoTo ERR_HANDLER
        lsDPFEOfNonDefaultSettingsFile = msCometClientRootDP_BS & "Comet.ini" 'look up the INI settings variable in the general settings INI file

        If fncDoesFileExist(lsDPFEOfNonDefaultSettingsFile) = SUCCESS Then
            gsDPFEOfTextINIFile = lsDPFEOfNonDefaultSettingsFile
            subAppendToLog("Using override settings file (applies to all users) " & gsDPFEOfTextINIFile)
        Else
            ' Multi-copy mode falls back to CometRun.ini whatever the loader is named; the
            ' single-user path uses the loader's own name instead.
            gsDPFEOfTextINIFile = msCometClientRootDP_BS + "CometRun.ini" 'to prevent the need for the various @ macros
            subAppendToLog("Using setting file " & gsDPFEOfTextINIFile)
        End If
        If fncDoesFileExist(gsDPFEOfTextINIFile) <> SUCCESS Then
            subAppendToLog("The Comet loader settings file " & gsDPFEOfTextINIFile & " does not exist. Please obtain this file from the Comet application install folder, normally on the server in the Comet support files folder \Install\CometRights\CometRun.ini")
            gfStopLoadCondition = True
            Exit Sub
        End If
        '2012-08-26 This value is more critical than most, so do a quick check to be sure it's there
        Dim lsServerRoot As String
        ' CometPath is the server root that every copy comes from. Without it there is no source
        ' folder, so the load stops here.
        lsServerRoot = fncExtractINIValueFromFile("CometPath", gsDPFEOfTextINIFile, True, "")
        If fncNullOrZLSOrEmpty(lsServerRoot) = True Then
            subAppendToLog("The Comet loader settings file " & gsDPFEOfTextINIFile & " & is missing the setting 'CometPath=', the location of the support files root folder. Please either add the variable and value, or obtain a new settings file from the Comet application install folder, normally on the server in the Comet support files folder \Install\CometRights\CometRun.ini")
            gfStopLoadCondition = True
            Exit Sub
        End If
        msCometServerRootDP_BS = lsServerRoot
        ' A trailing backslash is required because Update\ and Install are appended directly.
        If Right(msCometServerRootDP_BS, 1) <> "\" Then
            msCometServerRootDP_BS = msCometServerRootDP_BS & "\"
        End If
        subAppendToLog("Comet Server root is " & msCometServerRootDP_BS)
        ' For example, CometPath=S:\Comet gives S:\Comet\Update\CurrentVersion.ini.
        msDPFEOfCurrentVersionFile = msCometServerRootDP_BS & "Update\CurrentVersion.ini"
        subAppendToLog("Current Version File is  " & msDPFEOfCurrentVersionFile)
        'InternetTrial mode means do not attempt to load from a network mapped location

        If fncIsYNLookupVariableYes(fncExtractINIValueFromFile("Internet Trial Mode", gsDPFEOfTextINIFile, True, "")) = True Then
            mfInternetTrialMode = True
            subAppendToLog("In Internet trial mode")
        Else
            mfInternetTrialMode = False
        End If

        '2011-01-04 Client wanted to always use a shortcut and disallow automatic updates
        '6.05.00 2011-01-11 Make the code default to using automatic updating but give the option to turn it off
        '6.12.00 2012-05-22 Make the code default to using automatic updating but give the option to turn it off
        'Note that despite above reasoning regarding allowing scripted launches with command line parameters,
        'we will never support command line parameters

        'Patch the global override INI file into the place, even though it does not exist in the standard order of looking for INI files when it is intended as an all-user override
        Dim lsAppFEOverride As String = Trim(fncExtractINIValueFromFile("Override App Filename", gsDPFEOfTextINIFile, True, ""))
        Select Case lsAppFEOverride
            Case ""
                msOverrideAppFilename = ""
            Case Else
                msOverrideAppFilename = lsAppFEOverride
                subAppendToLog("Using preset Comet frontend filename " & msOverrideAppFilename)
        End Select

        Dim lsAccessEXEOverride As String = Trim(fncExtractINIValueFromFile("Override Access EXE location", gsDPFEOfTextINIFile, True, ""))
        Select Case lsAccessEXEOverride
            Case ""
                msOverrideAccessEXELocation = ""
            Case Else
                msOverrideAccessEXELocation = lsAccessEXEOverride
                subAppendToLog("Using override Access EXE filename " & msOverrideAccessEXELocation)
        End Select

        If fncIsYNLookupVariableYes(fncExtractINIValueFromFile("Ignore Workgroup File", gsDPFEOfTextINIFile, True, "")) = True Then
            mfIgnoreWorkgroupFile = True
            subAppendToLog("Ignoring Workgroup file")
        Else
            mfIgnoreWorkgroupFile = False
        End If

        If fncIsYNLookupVariableYes(fncExtractINIValueFromFile("Disable Lockfile Warning", gsDPFEOfTextINIFile, True, "")) = True Then
            mfDisableLockFileWarning = True
            subAppendToLog("Lock File warning disabled")
        Else
            mfDisableLockFileWarning = False
        End If

        Dim FileCopySizeOverride As String = fncExtractINIValueFromFile("Max Frontend File Size Before Replacement", gsDPFEOfTextINIFile, True, "")
        Select Case FileCopySizeOverride
            Case ""
                mlMaxFrontendFileSizeBeforeAutoReplacement = conlDefaultMaximumFileSizeBeforeReplacement
            Case Else
                If IsNumeric(FileCopySizeOverride) Then
                    mlMaxFrontendFileSizeBeforeAutoReplacement = CType(FileCopySizeOverride, Long)
                Else
                    mlMaxFrontendFileSizeBeforeAutoReplacement = conlDefaultMaximumFileSizeBeforeReplacement
                End If
        End Select
        '2010-09-22 'set app version and filespecs for the multicopy scenario

        subSetVersionVariablesMultiCopy(msCometClientRootDP_BS)


        ' subSetVersionVariablesMultiCopy, called just above, has already read the overrides set
        ' earlier in this routine. InStr returns the match position, and any nonzero position
        ' counts as True. The match ignores case and can occur anywhere in the path, so a loader
        ' run from inside the server's Install or Update folder is refused.
        If msCometFinalClientFrontendDPFE <> "" Then
            If InStr(msCometFinalClientFrontendDPFE, msCometServerRootDP_BS + "Install", vbTextCompare) Then
                subAppendToLog("You are attempting to launch Comet from the install folder " & msCometFinalClientFrontendDPFE & ". This is not recommended. Please copy the install folder to a local drive on the user's computer and create a shortcut to CometRun.exe ")
                gfStopLoadCondition = True
                Exit Sub
            End If
            If InStr(msCometFinalClientFrontendDPFE, msCometServerRootDP_BS + "Update", vbTextCompare) Then
                subAppendToLog("You are attempting to launch Comet from the Update folder " & msCometFinalClientFrontendDPFE & ". This is not recommended. Please copy the install folder to a local drive on the user's computer and create a shortcut to CometRun.exe ")
                gfStopLoadCondition = True
                Exit Sub
            End If
        End If
        subAppendToLog("Copying Comet version since always copied in multi-copy mode:" + msCometFinalClientFrontendDPFE)
        ' Multi-copy mode skips the date check. The new timestamped name never exists yet, so it
        ' is always filled from the server.
        subUpdateComet(True)

        ' mfExitWithoutLaunch is set by subUpdateComet when the copy fails or the user cancels, so
        ' Access is not started on a missing file.
        If mfExitWithoutLaunch = False Then
            subAppendToLog("Launching Comet using shortcut: " _
                & msCometLaunchShortcut)
            ' Shell returns the new process ID without waiting, so the loader can finish while
            ' Access keeps running.
            liShellReturnID = Shell(msCometLaunchShortcut, AppWinStyle.MaximizedFocus, False) 'no blocking, this works too and shows the app properly in the taskbar 2010-04-16
        End If 'MULTI-COPY Legacy
EXIT_SUB:
        Exit Sub

ERR_HANDLER:
        subAppendToLog("Error in subMultiCopyCometLaunch: " & Err.Description)
        Resume EXIT_SUB
    End Sub
    ''' <summary>
    ''' Single-user launch. It keeps one local frontend per loader name and refreshes it only when
    ''' it is missing, larger than the size limit, forced by Always Replace Comet, or dated
    ''' differently from the server version file.
    ''' </summary>
    Public Sub subOldCometLaunch()
        '************************************************************************************************************************
        'PURPOSE: Launch version of Comet that will check a version file on the server for a copy date, then
        '  will copy a new version to the user's local hard disk or their home folder on the server
        '
        'Modification history
        '2014-02-24 Port to .net versions of code
        '2013-04-05 For future, warn user if attempting to use Install folder as the location for Comet
        '2012-08-18 New code to prevent a partially copied Comet version from being used
        '2012-09-20 Make comparison with registry case-insensitive
        '2013-03-13 Fix shortcut link to comet
        '***End of Comet Standard Main Header
        Dim liShellReturnID As Integer
        Dim FileCopySettings As String
        Dim lsDPFEOfNonDefaultSettingsFile As String '2012-08-26
        Dim lfSourceFileIsCopied As Boolean
        Dim lo_newFI As System.IO.FileInfo 'connect .net 2013-04


        On Error GoTo ERR_HANDLER
        lsDPFEOfNonDefaultSettingsFile = msCometClientRootDP_BS & "Comet.ini" 'look up the INI settings variable in the general settings INI file

        If fncDoesFileExist(lsDPFEOfNonDefaultSettingsFile) = SUCCESS Then
            gsDPFEOfTextINIFile = lsDPFEOfNonDefaultSettingsFile
            subAppendToLog("Using override settings file (applies to all users) " & gsDPFEOfTextINIFile)
        Else
            ' Here the fallback settings file is named after the loader, so Sales.exe reads
            ' Sales.ini.
            gsDPFEOfTextINIFile = msCometClientRootDP_BS + msLoaderFilenameF + ".ini" 'to prevent the need for the various @ macros
            subAppendToLog("Using setting file " & gsDPFEOfTextINIFile)
        End If
        If fncDoesFileExist(gsDPFEOfTextINIFile) <> SUCCESS Then
            subAppendToLog("The Comet loader settings file " & gsDPFEOfTextINIFile & " does not exist. Please obtain this file from the Comet application install folder, normally on the server in the Comet support files folder \Install\CometRights\CometRun.ini")
            gfStopLoadCondition = True
            Exit Sub
        End If
        '2012-08-26 This value is more critical than most, so do a quick check to be sure it's there
        Dim lsServerRoot As String
        lsServerRoot = fncExtractINIValueFromFile("CometPath", gsDPFEOfTextINIFile, True, "")
        If fncNullOrZLSOrEmpty(lsServerRoot) = True Then
            subAppendToLog("The Comet loader settings file " & gsDPFEOfTextINIFile & " & is missing the setting 'CometPath=', the location of the support files root folder. Please either add the variable and value, or obtain a new settings file from the Comet application install folder, normally on the server in the Comet support files folder \Install\CometRights\CometRun.ini")
            gfStopLoadCondition = True
            Exit Sub
        Else
            msCometServerRootDP_BS = lsServerRoot
        End If
        If Right(msCometServerRootDP_BS, 1) <> "\" Then
            msCometServerRootDP_BS = msCometServerRootDP_BS & "\"
        End If
        subAppendToLog("Comet Server root is " & msCometServerRootDP_BS)
        msDPFEOfCurrentVersionFile = msCometServerRootDP_BS & "Update\CurrentVersion.ini"
        subAppendToLog("Current Version File is  " & msDPFEOfCurrentVersionFile)
        'InternetTrial mode means do not attempt to load from a network mapped location

        lsDPFEOfNonDefaultSettingsFile = Trim(fncExtractINIValueFromFile("Internet Trial Mode", gsDPFEOfTextINIFile, True, ""))
        ' lsDPFEOfNonDefaultSettingsFile is reused from here on to hold setting values, not a file
        ' path.
        Select Case lsDPFEOfNonDefaultSettingsFile
            ' Under Option Compare Text this Case list ignores case, so "y", "TRUE" and "yes" are
            ' all accepted, as is "1".
            Case "Yes", "Y", "True", "YES", "yes", "1"
                mfInternetTrialMode = True
                subAppendToLog("In Internet trial mode")
            Case Else
                mfInternetTrialMode = False
        End Select

        '2011-01-04 Client wanted to always use a shortcut and disallow automatic updates
        '6.05.00 2011-01-11 Make the code default to using automatic updating but give the option to turn it off
        '6.12.00 2012-05-22 Make the code default to using automatic updating but give the option to turn it off
        'Note that despite above reasoning regarding allowing scripted launches with command line parameters,
        'we will never support command line parameters

        'Patch the global override INI file into the place, even though it does not exist in the standard order of looking for INI files when it is intended as an all-user override
        Dim lsAppFEOverride As String = Trim(fncExtractINIValueFromFile("Override App Filename", gsDPFEOfTextINIFile, True, ""))
        Select Case lsAppFEOverride
            Case ""
                msOverrideAppFilename = ""
            Case Else
                msOverrideAppFilename = lsAppFEOverride
                subAppendToLog("Using preset Comet frontend filename " & msOverrideAppFilename)
        End Select

        Dim lsAccessEXEOverride As String = Trim(fncExtractINIValueFromFile("Override Access EXE location", gsDPFEOfTextINIFile, True, ""))
        Select Case lsAccessEXEOverride
            Case ""
                msOverrideAccessEXELocation = ""
            Case Else
                msOverrideAccessEXELocation = lsAccessEXEOverride
                subAppendToLog("Using override Access EXE filename " & msOverrideAccessEXELocation)
        End Select

        lsDPFEOfNonDefaultSettingsFile = (fncExtractINIValueFromFile("Ignore Workgroup File", gsDPFEOfTextINIFile, True, ""))
        Select Case lsDPFEOfNonDefaultSettingsFile
            Case "Yes", "Y", "True", "YES", "yes", "1"
                mfIgnoreWorkgroupFile = True
                subAppendToLog("Ignoring Workgroup file")
            Case Else
                mfIgnoreWorkgroupFile = False
        End Select


        lsDPFEOfNonDefaultSettingsFile = (fncExtractINIValueFromFile("Disable Lockfile Warning", gsDPFEOfTextINIFile, True, ""))
        Select Case lsDPFEOfNonDefaultSettingsFile
            Case "Yes", "Y", "True", "YES", "yes", "1"
                mfDisableLockFileWarning = True
                subAppendToLog("Lock File warning disabled")
            Case Else
                mfDisableLockFileWarning = False
        End Select

        ' The value is in bytes. A blank or non-numeric value falls back to 300000000, and the
        ' local frontend size is compared against it below.
        Dim FileCopySizeOverride As String = fncExtractINIValueFromFile("Max Frontend File Size Before Replacement", gsDPFEOfTextINIFile, True, "")
        Select Case FileCopySizeOverride
            Case ""
                mlMaxFrontendFileSizeBeforeAutoReplacement = conlDefaultMaximumFileSizeBeforeReplacement
            Case Else
                If IsNumeric(FileCopySizeOverride) Then
                    mlMaxFrontendFileSizeBeforeAutoReplacement = CType(FileCopySizeOverride, Long)
                Else
                    mlMaxFrontendFileSizeBeforeAutoReplacement = conlDefaultMaximumFileSizeBeforeReplacement
                End If
        End Select
        ' This must run after all the override settings above are read, because it uses
        ' msOverrideAppFilename, msOverrideAccessEXELocation and mfIgnoreWorkgroupFile.
        subSetVersionVariablesSingleApp(msCometClientRootDP_BS)


        ' True means the frontend was just replaced, which skips the server date check further
        ' down.
        lfSourceFileIsCopied = False

        '2013-12-23
        If msCometFinalClientFrontendDPFE <> "" Then
            If InStr(msCometFinalClientFrontendDPFE, msCometServerRootDP_BS + "Install", vbTextCompare) Then
                subAppendToLog("You are attempting to launch Comet from the install folder " & msCometFinalClientFrontendDPFE & ". This is not recommended. Please copy the install folder to a local drive on the user's computer and create a shortcut to CometRun.exe ")
                gfStopLoadCondition = True
                Exit Sub
            End If
        End If


        '2010-03-12-begin copy
        'if the local frontend file does not exist, copy it regardless of user settings; otherwise use the user settings

        If lfSourceFileIsCopied = False Then
            ' A missing local frontend is copied regardless of the other settings.
            If fncDoesFileExist(msCometFinalClientFrontendDPFE) <> SUCCESS Then
                subAppendToLog("Copying Comet version since destination file did not exist:" + msCometFinalClientFrontendDPFE)
                subUpdateComet(False)
            Else
                lo_newFI = My.Computer.FileSystem.GetFileInfo(msCometFinalClientFrontendDPFE)
                ' Example: a 345678901-byte file is logged as 346 MB against the default limit of
                ' 300 MB, and it is replaced.
                If lo_newFI.Length > mlMaxFrontendFileSizeBeforeAutoReplacement Then
                    subAppendToLog("The Comet frontend file size is " & Format(lo_newFI.Length / 1000000, "####") & "MB which has exceeded the maximum limit of " & Format(mlMaxFrontendFileSizeBeforeAutoReplacement / 1000000, "####") & " MB so Comet will refresh it from the server")
                    subUpdateComet(False)
                Else
                    lsDPFEOfNonDefaultSettingsFile = fncExtractINIValueFromFile("Always Replace Comet", gsDPFEOfTextINIFile, True, "")
                    ' These = comparisons also follow Option Compare Text, so "y" or "TRUE" count
                    ' as yes too.
                    If lsDPFEOfNonDefaultSettingsFile = "Yes" Or lsDPFEOfNonDefaultSettingsFile = "Y" Or lsDPFEOfNonDefaultSettingsFile = "True" Or lsDPFEOfNonDefaultSettingsFile = "YES" Or lsDPFEOfNonDefaultSettingsFile = "yes" Or lsDPFEOfNonDefaultSettingsFile = "1" Then
                        subAppendToLog("Begin refresh of " & msCometFinalClientFrontendDPFE & " (Always replace Comet=" & lsDPFEOfNonDefaultSettingsFile & ")")

                        ' The prompt appears only when the lock file exists and the warning is not
                        ' disabled. Otherwise the copy is tried directly, and subUpdateComet stops
                        ' the launch if it fails.
                        If fncDoesFileExist(msCometFrontendLockFileDPFE) = SUCCESS And mfDisableLockFileWarning = False Then
                            subAppendToLog("Lockfile exists " & msCometFrontendLockFileDPFE)
                            Select Case MessageBox.Show("Comet is trying to update your application file " _
                                    & msCometFinalClientFrontendDPFE _
                                    & ", but this file may already be open or in use.  Close all Comet versions then click the OK button", "Comet Automatic Update", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
                                Case System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Yes
                                    subUpdateComet(False) 'no multi-language yet since launcher doesn't have a language file

                                Case Else
                                    ' Cancel leaves the old file in place and ends without
                                    ' starting Access.
                                    mfExitWithoutLaunch = True
                            End Select
                        Else
                            subUpdateComet(False)
                        End If
                        ' This is set even when the user cancelled the lock file prompt, so the
                        ' server date check below is skipped in both cases.
                        lfSourceFileIsCopied = True  'copy in progress
                    Else
                        subAppendToLog("Using existing Comet front-end file")
                        lfSourceFileIsCopied = False 'a file may be relocated to local disk but not copied unless there is a version problem or the user wants to copy it
                    End If 'result of reading the setting that force-replaces the Comet client file

                    If lfSourceFileIsCopied = False Then
                        lsServerRoot = fncExtractINIValueFromFile("Use Comet Automatic Update Process", gsDPFEOfTextINIFile, True, "")
                        ' Without this setting, the existing local file is launched with no
                        ' version check.
                        If fncNullOrZLSOrEmpty(lsServerRoot) = False Then 'found a setting in the (optional) INI file to be read
                            'app version exists on the server
                            If msDPFEOfCurrentVersionFile <> "" Then
                                lsServerRoot = Trim(lsServerRoot)
                                Select Case lsServerRoot
                                    ' This list has no "1", so a value of 1 turns automatic update
                                    ' off, unlike the other yes/no settings in this routine. Any
                                    ' value not listed leaves mfUseAutomaticUpdateProcess False
                                    ' and skips the server date check.
                                    Case "YES", "TRUE", "true", "True", "Y", "y", "Yes"
                                        mfUseAutomaticUpdateProcess = True
                                        subAppendToLog("Checking for a new version of Comet on the server")
                                        ' With automatic update on, a missing version file stops
                                        ' the load instead of launching the existing file.
                                        If fncDoesFileExist(msDPFEOfCurrentVersionFile) <> SUCCESS Then
                                            subAppendToLog("Comet could not find the new version control file " + msDPFEOfCurrentVersionFile + ". This file is normally provided with all Comet update files. ")
                                            gfStopLoadCondition = True
                                            Exit Sub
                                        Else
                                            lsDPFEOfNonDefaultSettingsFile = fncCheckForNewerCometVersionOnServer(msDPFEOfCurrentVersionFile, msCometFrontendFE, msCometFinalClientFrontendDPFE)
                                            ' Any non-SUCCESS text stops the load before Access
                                            ' starts, including the user's Cancel on the lock file
                                            ' prompt.
                                            If lsDPFEOfNonDefaultSettingsFile <> SUCCESS Then
                                                subAppendToLog("Problem checking for a new Comet version: " & lsDPFEOfNonDefaultSettingsFile)
                                                gfStopLoadCondition = True
                                                Exit Sub
                                            End If
                                        End If
                                    Case Else
                                        mfUseAutomaticUpdateProcess = False
                                End Select

                            End If
                        End If
                    End If
                End If 'file size is higher than server file
            End If 'file already exists on the local disk
        End If 'not already copied

        If mfExitWithoutLaunch = False Then
            subAppendToLog("Launching Comet using shortcut: " _
                & msCometLaunchShortcut)
            liShellReturnID = Shell(msCometLaunchShortcut, AppWinStyle.MaximizedFocus, False) 'no blocking, this works too and shows the app properly in the taskbar 2010-04-16
        End If
EXIT_SUB:
        Exit Sub

ERR_HANDLER:
        subAppendToLog("Error in subOldCometLaunch: " & Err.Description)
        Resume EXIT_SUB

    End Sub

    ''' <summary>
    ''' Multi-user launch. Each login gets its own copy of the loader, &lt;login&gt;.exe, plus
    ''' &lt;login&gt;.ini and &lt;login&gt;_INI.mdb, and then that copy is started. When the copy
    ''' reaches the single-user path, its frontend is named after it, for example
    ''' &lt;login&gt;.accde.
    ''' </summary>
    Public Sub subWTSDirector()
        '************************************************************************************************************************
        'PURPOSE: original overview of work:
        'EXE modules executed in the following order
        '1.  Exe executable-   	Compiled code that restarts as a user-based .exe version, a single copy and also restarts .com ini with the name of the user
        '2.  Exe executable-     Compiled code that copies cometrun.ini, cometINI to the user-specific startup ini name if not already copied
        '3.  VBA Version of Comet-	Main version of Comet.  Launch must restart this program minimized and with /x parameters to tell it to restart under
        '                               	the correct user wrapper using a shortcut
        '  Note that a restriction of this approach is that the comet.mde be shielded from the end users since admin won't be run in a user mode so they can't
        '  write a file over it. Net results is the entire app is secure, 99% anyway.  End users can change their profiles as they see fit but cannot modify the MDE compiled
        '*********************************************************************************************************************
        '
        'Modification history
        '2014-02-24 Port to .net versions of code
        '2013-04-05 For future, warn user if attempting to use Install folder as the location for Comet
        '***End of Comet Standard Main Header
        Dim liShellReturnID As Integer
        Dim lsFileCopyResult As String
        Dim lsDestinationDPFE As String, lsSourceDPFE As String
        On Error GoTo ERR_HANDLER

        If msCurrentUserLoginNameNoDomain = "" Then
            subAppendToLog("Loading WTSDirector, Comet cannot determine the network login name and therefore can't load Comet without a prompt")
            msCurrentUserLoginNameNoDomain = InputBox("Please enter a unique user name for multi-user Comet.  Try to use it the next time you use Comet since Comet creates a separate environment for each user.", _
                                         "Network User Name not Found", "Enter Your Name")
            If msCurrentUserLoginNameNoDomain = "" Then
                gfStopLoadCondition = True
                subAppendToLog("Loading WTSDirector, Comet cannot determine the network login name and therefore can't load Comet without one entered")
            End If
            Exit Sub
        End If
        '********************************************************************************************
        'check for the .exe that will be pointed to through a link in the start menu
        '********************************************************************************************
        Dim lsRemoteLaunchLinkDPFE As String
        ' The per-user loader is copied only when it does not exist yet. A later change to
        ' CometRun.exe does not reach per-user copies that already exist.
        lsRemoteLaunchLinkDPFE = msCometClientRootDP_BS + msCurrentUserLoginNameNoDomain + ".exe"
        lsSourceDPFE = msCometClientRootDP_BS + "CometRun.exe"
        lsDestinationDPFE = lsRemoteLaunchLinkDPFE
        '2010-06-01 no more NTFS lookups or ability to compress this file, therefore don't bother with settings lookup.
        '********************************************************************************************
        If fncDoesFileExist(lsDestinationDPFE) <> SUCCESS Then 'DPFE does not exist
            '********************************************************************************************
            If fncDoesFileExist(lsSourceDPFE) <> SUCCESS Then 'DPFE does not exist
                subAppendToLog("Comet can't load because the file " & lsSourceDPFE & " is not available to copy to " & lsDestinationDPFE)
                gfStopLoadCondition = True
                Exit Sub
            End If
            '***********execute the copy
            lsFileCopyResult = basDosFilefunctions_DotNet.fncDosFileCopy(lsSourceDPFE, lsDestinationDPFE, False)
        End If
        '2010-03-13 End copy
        '********************************************************************************************
        'do the same for the per-user ini file
        '********************************************************************************************

        '2010-11-08 Copy the app-default INI file if no user-specific INI file exists
        If fncDoesFileExist(msCometClientRootDP_BS & "Comet.ini") <> SUCCESS Then
            ' A Comet.ini in this folder already applies to all users, so a per-user ini is copied
            ' only when Comet.ini is absent.
            lsSourceDPFE = msCometClientRootDP_BS & "CometRun.ini"
            lsDestinationDPFE = msCometClientRootDP_BS & msCurrentUserLoginNameNoDomain & ".ini"
            If fncDoesFileExist(lsDestinationDPFE) <> SUCCESS Then 'DPFE does not exist
                If fncDoesFileExist(lsSourceDPFE) = SUCCESS Then 'source file exists

                    '***********execute the copy
                    lsFileCopyResult = basDosFilefunctions_DotNet.fncDosFileCopy(lsSourceDPFE, lsDestinationDPFE, False)

                Else
                    subAppendToLog("Comet can't load because the file " & lsSourceDPFE & " is not available to copy to " & lsDestinationDPFE)

                    gfStopLoadCondition = True
                    Exit Sub

                End If


            End If
        End If

        '********************************************************************************************
        'do the same for the ini database file
        '********************************************************************************************

        lsSourceDPFE = msCometClientRootDP_BS & "CometINI.MDB"
        ' This is copied from the CometINI.MDB template once per login and not overwritten here,
        ' so each user's settings persist between launches.
        lsDestinationDPFE = msCometClientRootDP_BS & msCurrentUserLoginNameNoDomain & "_INI.mdb"
        If fncDoesFileExist(lsDestinationDPFE) <> SUCCESS Then 'DPFE does not exist
            If fncDoesFileExist(lsSourceDPFE) = SUCCESS Then 'source file exists

                '***********execute the copy
                lsFileCopyResult = basDosFilefunctions_DotNet.fncDosFileCopy(lsSourceDPFE, lsDestinationDPFE, False)
            Else
                subAppendToLog("Comet can't load because the file " & lsSourceDPFE & " is not available to copy to " & lsDestinationDPFE)
                gfStopLoadCondition = True
                Exit Sub

            End If
        End If

        subAppendToLog("Launching " + lsRemoteLaunchLinkDPFE)

        ' This starts the per-user loader copy, not Access; that copy performs the frontend
        ' launch.
        liShellReturnID = Shell(lsRemoteLaunchLinkDPFE, AppWinStyle.NormalFocus, False)

EXIT_SUB:
        Exit Sub
ERR_HANDLER:
        subAppendToLog(Err.Description & vbNewLine & "Error with Comet Launch in Multi-User mode; Comet cannot be loaded without technical support.  Please contact Orbital Labs support at support@orbitallabs.example")
        Resume EXIT_SUB

    End Sub

    ''' <summary>
    ''' Returns SUCCESS when the local frontend is current or has been refreshed; otherwise it
    ''' returns a message for the log. It may copy the frontend through subUpdateComet, set
    ''' gfStopLoadCondition and write the stored date back through fncSetRegistryKey.
    ''' </summary>
    Public Function fncCheckForNewerCometVersionOnServer(psDPFEOfCurrentVersionFile As String, psCometFrontendFE As String, psCometFrontendDPFE As String) As String

        '************************************************************************************************************************
        'PURPOSE:  The current version control file is looked up and the version number is compared to the version number in
        ' the HKEY_CURRENT_USER registry on the user's local computer
        ' 3 prerequisites:  the variable CometReleaseVersionFile must be set to the location of the version file, and the main
        '  registry key contains the text----->        HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Comet
        ' there must be a sub-key called “version” containing string variables for each frontend named
        ' file will be compared before copying, filename is different for various frontend versions on the user's computer
        '
        'Modification history
        '2010-03-13-Copy application version file to local disk after copying application file
        '2014-02-24 Port to .net versions of code
        '***End of Comet Standard Main Header
        On Error GoTo ERR_HANDLER

        ' An empty path returns an explanatory message instead of SUCCESS, and callers treat any
        ' other text as failure.
        If psDPFEOfCurrentVersionFile = "" Then
            Dim lsMessage As String
            lsMessage = "You have not set the location of the file containing the version date.  This is set as a parameter called 'CometReleaseVersionTextFile' located at " + gsDPFEOfTextINIFile + ".  The automatic update process is disabled. "

            Return lsMessage

        Else
            Dim lsCurrentReleaseDateOnServer As String
            Dim lsRegistryVersionInfo As String
            Dim lsResult As String
            If fncDoesFileExist(psDPFEOfCurrentVersionFile) <> SUCCESS Then
                lsResult = "The file " + psDPFEOfCurrentVersionFile + " is not accessible by the current user. The user either does not have permission to read the file contents, or the network mapping is incorrect. Comet could not check for newer versions.  This file is always included in our Comet update files, available at http://www.orbitallabs.example/CometUpdate.html"
                gfStopLoadCondition = True
                Return lsResult
            End If
            'While ini files in commmon use are stored in the program files directory, the Version information is stored in the
            'HKEY_CURRENT_USER so that individual users can launch versions of Comet without regard to requiring Administrative Rights

            lsCurrentReleaseDateOnServer = fncExtractINIValueFromFile("Date New Version Copied", psDPFEOfCurrentVersionFile, True, "")
            ' An empty date would make every launch look like a new version, so it stops the load
            ' instead.
            If lsCurrentReleaseDateOnServer = "" Then
                gfStopLoadCondition = True
                Return "The parameter 'Date New Version Copied' cannot be read or the value does not exist in " + psDPFEOfCurrentVersionFile + ". The automatic update process cannot be performed. " _
                    + "Please check that the user has read permission to the file by opening the file in Notepad using the exact path.  A replacement copy of the file can be downloaded from http://www.orbitallabs.example/CometUpdate.html and is located in the main CometUpdate zip file. "
            End If

            ' The value name includes the full local frontend path, so each frontend file keeps
            ' its own stored date. When nothing is stored, "0000-00-00 00:00" is used, so a first
            ' launch on a profile takes the update branch unless the server file holds that exact
            ' text.
            lsRegistryVersionInfo = GetSetting("Comet", "Version", "DateUpdateCopiedToServer_" + psCometFrontendDPFE, "0000-00-00 00:00")

            'app exists on the server with different version number
            If lsCurrentReleaseDateOnServer <> lsRegistryVersionInfo Then
                ' The dates are compared as plain text, not parsed, so any difference counts as a
                ' new version, including a change of date format on the server. With a lock file
                ' present the user must confirm; Cancel returns a non-SUCCESS message, and the
                ' caller then stops the load.
                If fncDoesFileExist(msCometFrontendLockFileDPFE) = SUCCESS Then
                    subAppendToLog("The lockfile " & msCometFrontendLockFileDPFE & " exists, indicating Comet may already be open. ")
                    Select Case MessageBox.Show("A new release of Comet will now self-install.  Please close all Comet versions, then click the OK button.", "Update Comet", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
                        Case System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Yes
                            subUpdateComet(False)

                        Case Else
                            subAppendToLog("User Cancelled on lockfile warning")
                            Return "Load was User Cancelled" 'aborts the remainder of the load code
                    End Select

                Else
                    subUpdateComet(False)
                End If
                ' The date is stored only once the copy has been made, so a failed copy is tried
                ' again on the next launch.
                If mfExitWithoutLaunch = False Then
                    'next line executed if registry versions differ and the app is present
                    subAppendToLog("Setting Comet version key to " & lsCurrentReleaseDateOnServer)
                    'write value to the local registry if it's not set correctly
                    lsResult = fncSetRegistryKey("Comet", "Version", "DateUpdateCopiedToServer_" + psCometFrontendDPFE, lsCurrentReleaseDateOnServer)
                    ' A failed registry write is returned as the error text, so the caller stops
                    ' the load.
                    If lsResult <> SUCCESS Then
                        Return lsResult
                    End If
                End If
            End If
        End If 'Main Change Control ini present
        Return SUCCESS
EXIT_FUNCTION:
        Exit Function
ERR_HANDLER:
        ' A runtime error is returned as its description, so the caller treats it like any other
        ' failure.
        fncCheckForNewerCometVersionOnServer = Err.Description
        Resume EXIT_FUNCTION

    End Function 'fncCheckForNewerCometVersionOnServer()
    ''' <summary>
    ''' Sets the frontend name, extension, lock file path, Access path and launch command for the
    ''' single-user path. The Case values are Access major versions; any other version leaves the
    ''' frontend names as they were.
    ''' </summary>
    Public Sub subSetVersionVariablesSingleApp(ByRef psCometClientRootDP_BS As String)
        '************************************************************************************************************************
        'PURPOSE: Set version over-ride variables
        '
        'Modification history
        '2010-04-10  updated access EXE filespecs for client opening version
        '2011-12-13  make bug fix to use override Comet filenames for single-program automatic update process
        '2012-06-02  if mfIgnoreWorkgroupFile is set in the INI file, sub the missing file for the workgroup file
        '2012-08-20 Fix bug where lsCometFrontendExtension must be defined before it is used, with new variable lsCometLockFileExtension
        '2014-02-24 Port to .net versions of code
        '
        '***End of Comet Standard Main Header
        Dim llResult As Long
        Dim lsAccessEXEVersion As String
        Dim lfrtFileExists As Boolean
        Dim lsAccessEXEFileSpec As String
        Dim lfIsAccess64Bit As Boolean = False
        Dim lsFrontendFExtension As String, lsFrontendLockFileFE As String


        lsFrontendFExtension = ""
        lsFrontendLockFileFE = ""

        On Error GoTo ERR_HANDLER
        lsAccessEXEVersion = ""
        ' The variables passed in are read below as the detected Access EXE path, the major
        ' version and whether Access is 64-bit.
        lsAccessEXEFileSpec = fncLookupAccessVersionAndEXEFilespec(msDPFEOfMSACCESSEXE, mbyteAccessVersion, lfIsAccess64Bit)
        Select Case mbyteAccessVersion
            Case 17
                subAppendToLog("Access version 17.0 (2019) detected")
                If lfIsAccess64Bit = True Then
                    msCometFrontendF = "Comet19x64"
                    msCometFrontendFE = "Comet19x64.accde"
                Else
                    'The Comet frontend for 2013 is an .MDE file, but the Access frontend for 2010 and 2007 is an ACCDE file, due to limitations in
                    'the Access 2010 file compiler.  Comet installations move from .MDE to .ACCDE depending on the Access versions used by clients
                    'If the server version files are ACCDEs, ensure that all MDEs are removed from the server Update folder.
                    msCometFrontendF = "Comet19"
                    msCometFrontendFE = "Comet19.accde"

                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"

            Case 16
                subAppendToLog("Access version 16.0 (2016) detected")
                If lfIsAccess64Bit = True Then
                    msCometFrontendF = "Comet16x64"
                    msCometFrontendFE = "Comet16x64.accde"
                Else
                    'The Comet frontend for 2013 is an .MDE file, but the Access frontend for 2010 and 2007 is an ACCDE file, due to limitations in
                    'the Access 2010 file compiler.  Comet installations move from .MDE to .ACCDE depending on the Access versions used by clients
                    'If the server version files are ACCDEs, ensure that all MDEs are removed from the server Update folder.
                    msCometFrontendF = "Comet16"
                    msCometFrontendFE = "Comet16.accde"

                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            ' Access 15 uses the Comet12 file names here. subSetVersionVariablesMultiCopy maps the
            ' 32-bit case to Comet10 instead.
            Case 15
                If lfIsAccess64Bit = True Then
                    subAppendToLog("Access version 15 64-bit (2013) detected")
                    msCometFrontendF = "Comet12x64"
                    msCometFrontendFE = "Comet12x64.accde"

                Else
                    subAppendToLog("Access version 15 32-bit (2013) detected-Access.Application.14")
                    msCometFrontendF = "Comet12"
                    msCometFrontendFE = "Comet12.accde"
                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case 14
                If lfIsAccess64Bit = True Then
                    subAppendToLog("Access version 14 64-bit (2010) detected")
                    msCometFrontendF = "Comet10x64"
                    msCometFrontendFE = "Comet10x64.accde"
                    msCometFrontendExtension = "accde"
                    msCometLockFileExtension = "laccdb"

                Else
                    subAppendToLog("Access version 14 32-bit (2010) detected")
                    msCometFrontendF = "Comet10"
                    msCometFrontendFE = "Comet10.accde"
                    msCometFrontendExtension = "accde"
                    msCometLockFileExtension = "laccdb"

                End If
            ' Versions 12 and 11 are handled only in single-user mode; multi-copy mode has no
            ' mapping for them. Version 11 uses the mde and ldb extensions.
            Case 12
                subAppendToLog("Access version 12 32-bit (2007) detected")
                msCometFrontendF = "comet07"
                msCometFrontendFE = "Comet07.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"

            Case 11
                subAppendToLog("Access version 11 32-bit (2003) detected")
                msCometFrontendF = "comet03"
                msCometFrontendFE = "Comet03.mde"
                msCometFrontendExtension = "mde"
                msCometLockFileExtension = "ldb"

        End Select 'olCometVersion

        ' Only the names listed are honoured. Any other value is ignored without a message, and
        ' the names chosen for the detected version stay. The Comet19 names are not in this list,
        ' unlike in multi-copy mode.
        Select Case msOverrideAppFilename  'For comparison, upper or lower case does not matter since it's the Windows filename
            'The client PC must always have a valid application file name already installed on the machine, so a different frontend filename
            ' requires that the launcher be renamed or that any other app files be copied to the user's machine manually
            Case ""
            Case "Comet03.mde"
                msCometFrontendF = "Comet03"
                msCometFrontendFE = "Comet03.mde"
                msCometFrontendExtension = "mde"
                msCometLockFileExtension = "ldb"
            Case "Comet07.accde" 'default app filename
                msCometFrontendF = "Comet07"
                msCometFrontendFE = "Comet07.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet10.accde" 'default app filename
                msCometFrontendF = "Comet10"
                msCometFrontendFE = "Comet10.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet10x64.accde" 'default app filename
                msCometFrontendF = "Comet10x64"
                msCometFrontendFE = "Comet10x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet12.accde" 'default app filename
                msCometFrontendF = "Comet12"
                msCometFrontendFE = "Comet12.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet12x64.accde" 'default app filename
                msCometFrontendF = "Comet12x64"
                msCometFrontendFE = "Comet12x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet16.accde" 'default app filename
                msCometFrontendF = "Comet16"
                msCometFrontendFE = "Comet16.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet16x64.accde" 'default app filename
                msCometFrontendF = "Comet16x64"
                msCometFrontendFE = "Comet16x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case Else
        End Select

        '2011-12-13 Force the reset of the default name since the version taken from the override INI file will be used instead
        If msLoaderFilenameF = "CometRun" Then
            ' With the standard loader name, the frontend keeps its server name. Any other loader
            ' name gets a frontend named after itself: Sales.exe uses Sales.accde and the lock
            ' file Sales.laccdb. The name comparison ignores case.
            msCometFinalClientFrontendDPFE = psCometClientRootDP_BS + msCometFrontendFE
            msCometFrontendLockFileDPFE = psCometClientRootDP_BS + msCometFrontendF + "." + msCometLockFileExtension
        Else
            'confirmed load mode must always be used
            Dim lsFinalClientFrontendFE As String = msLoaderFilenameF + "." + msCometFrontendExtension
            Dim lsFrontendLockFileFEx As String = msLoaderFilenameF + "." + msCometLockFileExtension
            msCometFinalClientFrontendDPFE = psCometClientRootDP_BS + lsFinalClientFrontendFE
            msCometFrontendLockFileDPFE = psCometClientRootDP_BS + lsFrontendLockFileFEx

        End If

        ' An override path that does not exist is ignored, and the detected Access EXE is used.
        If msOverrideAccessEXELocation <> "" Then
            If fncDoesFileExist(msOverrideAccessEXELocation) = SUCCESS Then
                subAppendToLog("Using Override Access EXE location " + msOverrideAccessEXELocation)
                msDPFEOfMSACCESSEXE = msOverrideAccessEXELocation
            End If
        End If
        ' Example result: <Access EXE> "C:\Comet\Comet16.accde" /wrkgrp "C:\Comet\CometWG.mdw"
        ' /User user, where the /wrkgrp part appears only when the workgroup file is found.
        If mfIgnoreWorkgroupFile = True Then

            msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34)
        Else
            If fncDoesFileExist(psCometClientRootDP_BS + "CometWG.mdw") = SUCCESS Then
                msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34) & " /wrkgrp " & Chr(34) & psCometClientRootDP_BS + "CometWG.mdw" & Chr(34) & " /User user"
            Else 'user doesn't have the workgroup file in the local directory, ignore it
                mfIgnoreWorkgroupFile = True
                subAppendToLog("Ignore Workgroup File=false and workgroup file missing:" & psCometClientRootDP_BS & "CometWG.mdw")

                msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                   & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34)

            End If
        End If
EXIT_SUB:
        Exit Sub
ERR_HANDLER:
        subAppendToLog(Err.Description & " in subSetVersionVariablesSingleApp")
        ' Any error stops the load, since the launch command may be incomplete.
        gfStopLoadCondition = True
        Resume EXIT_SUB



    End Sub

    ''' <summary>
    ''' Multi-copy counterpart. It maps only Access 14 to 17, gives every launch a new local
    ''' frontend name, creates the per-user INI database and builds a command that passes that
    ''' database name through /cmd.
    ''' </summary>
    Public Sub subSetVersionVariablesMultiCopy(ByRef psCometClientRootDP_BS As String)
        '************************************************************************************************************************
        'PURPOSE: Sets version over-ride variables for the newly implemented multi-copy version of Comet launch
        'Front-end Filname=Comet10.accde
        'Backend File Name=CometBack_<PCNAME>_<DateStamp>.accdb
        'Change warning:
        'Note that the backend file name contains a date and the AccessWarnings routines checks to ensure the backend file matches the frontend file
        'if the file version changes, no compacting of the frontend may be done since the frontend has its own date file initially set when it is compiled
        '
        'Modification history
        '2010-09-22-New code for new multi-copy Comet version
        '2011-09-19 Force 64-bit Access lookups here and below so that a separate INI file for each Access version isn’t necessary
        '2012-01-10 Remove all filenames starting with Master_ to prevent confusion with real master database
        '2012-08-20 Fix bug where lsCometFrontendExtension must be defined before it is used, with new variable lsCometLockFileExtension

        '***End of Comet Standard Main Header
        Dim llResult As Long
        Dim lsAccessEXEVersion As String
        Dim lfrtFileExists As Boolean
        Dim lsAccessEXEFileSpec As String
        Dim lfIsAccess64Bit As Boolean = False
        Dim lsFrontendFExtension As String, lsFrontendLockFileFE As String


        lsFrontendFExtension = ""
        lsFrontendLockFileFE = ""

        On Error GoTo ERR_HANDLER
        lsAccessEXEVersion = ""
        lsAccessEXEFileSpec = fncLookupAccessVersionAndEXEFilespec(msDPFEOfMSACCESSEXE, mbyteAccessVersion, lfIsAccess64Bit)
        Select Case mbyteAccessVersion
            Case 17
                subAppendToLog("Access version 17.0 (2019) detected")
                If lfIsAccess64Bit = True Then
                    msCometFrontendF = "Comet19x64"
                    msCometFrontendFE = "Comet19x64.accde"
                Else
                    msCometFrontendF = "Comet19"
                    msCometFrontendFE = "Comet19.accde"

                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case 16
                subAppendToLog("Access version 16.0 (2016) detected")
                If lfIsAccess64Bit = True Then
                    msCometFrontendF = "Comet16x64"
                    msCometFrontendFE = "Comet16x64.accde"
                Else
                    msCometFrontendF = "Comet16"
                    msCometFrontendFE = "Comet16.accde"

                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"

            Case 15
                If lfIsAccess64Bit = True Then
                    subAppendToLog("Access version 15 64-bit (2013) detected")
                    msCometFrontendF = "Comet12x64"
                    msCometFrontendFE = "Comet12x64.accde"

                Else
                    subAppendToLog("Access version 15 32-bit (2013) detected-Access.Application.14")
                    msCometFrontendF = "Comet10"
                    msCometFrontendFE = "Comet10.accde"
                End If
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case 14
                If lfIsAccess64Bit = True Then
                    subAppendToLog("Access version 14 64-bit (2010) detected")
                    msCometFrontendF = "Comet10x64"
                    msCometFrontendFE = "Comet10x64.accde"
                    msCometFrontendExtension = "accde"
                    msCometLockFileExtension = "laccdb"

                Else
                    subAppendToLog("Access version 14 32-bit (2010) detected")
                    msCometFrontendF = "Comet10"
                    msCometFrontendFE = "Comet10.accde"
                    msCometFrontendExtension = "accde"
                    msCometLockFileExtension = "laccdb"

                End If

        End Select 'olCometVersion

        Select Case msOverrideAppFilename  '2010-03-12
            Case ""
            Case "Comet10.accde" 'default app filename
                msCometFrontendF = "Comet10"
                msCometFrontendFE = "Comet10.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet10x64.accde" 'default app filename
                msCometFrontendF = "Comet10x64"
                msCometFrontendFE = "Comet10x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet12.accde" 'default app filename
                msCometFrontendF = "Comet12"
                msCometFrontendFE = "Comet12.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet12x64.accde" 'default app filename
                msCometFrontendF = "Comet12x64"
                msCometFrontendFE = "Comet12x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet16.accde" 'default app filename
                msCometFrontendF = "Comet16"
                msCometFrontendFE = "Comet16.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet16x64.accde" 'default app filename
                msCometFrontendF = "Comet16x64"
                msCometFrontendFE = "Comet16x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet19.accde" 'default app filename
                msCometFrontendF = "Comet19"
                msCometFrontendFE = "Comet19.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case "Comet19x64.accde" 'default app filename
                msCometFrontendF = "Comet19x64"
                msCometFrontendFE = "Comet19x64.accde"
                msCometFrontendExtension = "accde"
                msCometLockFileExtension = "laccdb"
            Case Else
        End Select

        '2011-12-13 Force the reset of the default name since the version taken from the override INI file will be used instead

        'Multi-copy Comet must be launched with a run.mde that copies the front-end mde down to the local PC
        'and creates both a zmaster.mde that versions comet and an ini file for the user based on the windows login name
        'The windows user name will be fed to the scripted, dynamic launch as a locally created Admin run.mde launches the
        'comet.mde or comet.accde as a user,allowing each user to have independent control of their database read settings,
        'yet the frontend can be compiled as a user without administrative rights
        '2010-09-24-The dynamic file copy process copies each version of the frontend to a unique local filename, which is versioned.  The update date of the original
        'server file is used as the version control.
        'extra fluff at the end of the file to make each pc version unique, needed by MS Access
        msCometFinalClientFrontendF = "zComet" & Date.Now.ToString(conDateFormat) + msCurrentUserLoginNameNoDomain
        ' The base name built just above is "zComet", then the launch time in yyyyMMddHHmmssFF
        ' form, then the login name. Every launch therefore writes a new local file instead of
        ' replacing one that Access may still hold open. The extension is always .accde here,
        ' whatever msCometFrontendExtension holds, while the lock file name below does use
        ' msCometLockFileExtension.
        msCometFinalClientFrontendFE = msCometFinalClientFrontendF + ".accde"
        msCometFinalClientFrontendDPFE = psCometClientRootDP_BS + msCometFinalClientFrontendFE
        msCometFinalClientLockfileDPFE = psCometClientRootDP_BS + msCometFinalClientFrontendF + "." + msCometLockFileExtension

        If msOverrideAccessEXELocation <> "" Then
            If fncDoesFileExist(msOverrideAccessEXELocation) = SUCCESS Then
                subAppendToLog("Using Override Access EXE location " + msOverrideAccessEXELocation)
                msDPFEOfMSACCESSEXE = msOverrideAccessEXELocation
            End If
        End If

        '2012-08-26 Create INI files if they don't exist, using this sub
        Dim lsSourceDPFE As String = msCometClientRootDP_BS & "CometINI.MDB"
        ' lsFEINI is the bare file name passed on the command line; lsDestinationDPFE is the full
        ' path of the same file.
        Dim lsFEINI As String = msCurrentUserLoginNameNoDomain & "_INI.mdb"
        Dim lsDestinationDPFE As String = msCometClientRootDP_BS & msCurrentUserLoginNameNoDomain & "_INI.mdb"
        Dim lsFileCopyResult As String
        If fncDoesFileExist(lsDestinationDPFE) <> SUCCESS Then 'DPFE does not exist
            If fncDoesFileExist(lsSourceDPFE) = SUCCESS Then 'source file exists

                '***********execute the copy
                lsFileCopyResult = basDosFilefunctions_DotNet.fncDosFileCopy(lsSourceDPFE, lsDestinationDPFE, False)
            Else
                subAppendToLog("Comet can't load because the file " & lsSourceDPFE & " is not available to copy to " & lsDestinationDPFE)

                ' A missing template stops the load before the launch command is built.
                gfStopLoadCondition = True
                Exit Sub

            End If
        End If

        If mfIgnoreWorkgroupFile = True Then
            ' /cmd passes the per-user INI database file name, without its folder, to the
            ' frontend. Access requires /cmd to be the last option, so it stays at the end of each
            ' command built here.
            msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34) & " /cmd " & lsFEINI

        Else
            If fncDoesFileExist(psCometClientRootDP_BS + "CometWG.mdw") = SUCCESS Then
                msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                    & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34) & " /wrkgrp " & Chr(34) & psCometClientRootDP_BS + "CometWG.mdw" & Chr(34) & " /User user /cmd " & lsFEINI
            Else 'user doesn't have the workgroup file in the local directory, ignore it
                mfIgnoreWorkgroupFile = True
                subAppendToLog("Ignore Workgroup File=false and workgroup file missing:" & psCometClientRootDP_BS & "CometWG.mdw")

                msCometLaunchShortcut = msDPFEOfMSACCESSEXE + " " _
                    & Chr(34) + msCometFinalClientFrontendDPFE + Chr(34) & " /cmd " & lsFEINI

            End If
        End If
EXIT_SUB:
        Exit Sub
ERR_HANDLER:
        subAppendToLog(Err.Description & " in subSetVersionVariablesMultiCopy")
        gfStopLoadCondition = True
        Resume EXIT_SUB


    End Sub

    ''' <summary>
    ''' Copies the frontend named for this Access version from the server Update folder to the final
    ''' local path. When the source is missing it falls back one release. A failed copy sets
    ''' mfExitWithoutLaunch, so the caller does not start Access.
    ''' </summary>
    Public Sub subUpdateComet(ByVal pfMultiCopyMode As Boolean)
        '************************************************************************************************************************
        'PURPOSE:  copying a new Comet version to the local drive or to N drive
        '
        'Modification history
        '2010-11-25 If multi-mode copy is selected, do not check Registry but just copy the multi.copy code so we force a copy of the mother ship
        '2012-05-22 all comet updates will now come from ... \Update\*.* no longer a special xp folder
        '2014-02-24 Port to .net versions of code
        '***End of Comet Standard Main Header
        Dim lsSourceCometFrontendDocumentDPFE As String, lsDestinationCometFrontendDocumentDPFE As String
        Dim lsFileCopyResult As String
        Dim lsCometFrontendOlderVersion As String = ""

        On Error GoTo ERR_HANDLER

        lsSourceCometFrontendDocumentDPFE = msCometServerRootDP_BS + "Update\" + msCometFrontendFE
        If fncDoesFileExist(lsSourceCometFrontendDocumentDPFE) <> SUCCESS Then
            subAppendToLog("The file " & lsSourceCometFrontendDocumentDPFE & " from the variable 'CometPath' as set up in the file " + gsDPFEOfTextINIFile + " does not exist.  Please download from the Comet update page the necessary files and copy them to this location. ")
            'default to one version back 2011-10-03
            Select Case msCometFrontendFE
                ' The fallback chain is 19 to 16 to 12 to 10 within the same bitness, and
                ' Comet10.accde maps to itself. Names not listed leave the fallback empty.
                Case "Comet19x64.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet16x64.accde"
                Case "Comet19.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet16.accde"
                Case "Comet16x64.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet12x64.accde"
                Case "Comet16.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet12.accde"
                Case "Comet12x64.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet10x64.accde"
                Case "Comet12.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet10.accde"
                Case "Comet10.accde" 'default app filename
                    lsCometFrontendOlderVersion = "Comet10.accde"
            End Select
            ' With no fallback file either, the stop flag is set and nothing is copied.
            If fncDoesFileExist(msCometServerRootDP_BS + "Update\" + lsCometFrontendOlderVersion) <> SUCCESS Then
                gfStopLoadCondition = True
                mfExitWithoutLaunch = True
                Exit Sub
            End If
            lsSourceCometFrontendDocumentDPFE = msCometServerRootDP_BS + "Update\" + lsCometFrontendOlderVersion


        End If

        ' Under Option Compare Text this path comparison ignores case, and it keeps a file from
        ' being copied onto itself.
        If lsSourceCometFrontendDocumentDPFE = msCometFinalClientFrontendDPFE Then
            subAppendToLog("The update file is the same as the frontend file.:" + msCometFinalClientFrontendDPFE)
            'In case this Sub is used for cases outside of the working normal app configurations, handle this gracefully
        Else
            lsFileCopyResult = basDosFilefunctions_DotNet.fncDosFileCopy(lsSourceCometFrontendDocumentDPFE, msCometFinalClientFrontendDPFE, False)
            If lsFileCopyResult <> SUCCESS Then
                subAppendToLog("Comet could not copy " & lsSourceCometFrontendDocumentDPFE & " to " & msCometFinalClientFrontendDPFE & " because Comet was open when you tried to update, or " & lsFileCopyResult)
                subAppendToLog("If you are an advanced user, you may be able to fix the problem by clicking on the Settings button, then checking the setting 'CometPath=', which should point to the server root Comet folder.")
                mfExitWithoutLaunch = True
            End If
        End If
EXIT_SUB:
        Exit Sub
ERR_HANDLER:
        subAppendToLog("Comet could not perform an update since the configuration settings are not correct.  Click on the Settings button to change the settings. Error:" & Err.Description)
        mfExitWithoutLaunch = True
        Resume EXIT_SUB
    End Sub


    ''' <summary>
    ''' Deletes the timestamped frontend copies (zComet*.accde) and their lock files that multi-copy
    ''' launches leave in psFolderDP_BS, once their last write is more than plDaysToKeep days old. A
    ''' file that can't be deleted, such as one still open in Access, is left and named in the result.
    ''' </summary>
    Public Function fncDeleteOldFrontendFiles(ByVal psFolderDP_BS As String, ByVal plDaysToKeep As Long) As String
        Dim lsNotDeleted As String = ""
        Dim ldtOldest As Date = Now.AddDays(-plDaysToKeep)

        For Each lsPattern As String In New String() {"zComet*.accde", "zComet*.laccdb"}
            For Each lsFileDPFE As String In Directory.GetFiles(psFolderDP_BS, lsPattern)
                If File.GetLastWriteTime(lsFileDPFE) < ldtOldest Then
                    Try
                        File.Delete(lsFileDPFE)
                    Catch ex As Exception
                        lsNotDeleted = lsNotDeleted & " " & lsFileDPFE
                    End Try
                End If
            Next
        Next
        If lsNotDeleted <> "" Then
            Return "Could not delete old frontend files:" & lsNotDeleted
        End If
        Return SUCCESS
    End Function

    ''' <summary>
    ''' The newest message goes first in the splash text box, while gsLogMessages keeps them oldest
    ''' first for the log file. The first entry is prefixed with a timestamp and the loader path.
    ''' Exceptions are swallowed so that logging never interrupts a launch.
    ''' </summary>
    Public Sub subAppendToLog(ByVal psText As String)
        '************************************************************************************************************************
        'PURPOSE:  Adds a message to the splash screen message box and to the cumulative loader log
        '
        'Modification history
        '2010-07-07 Add popup for debugging
        '2014-02-24 Port to .net versions of code
        '2014-11-05 replace MsgBox with messagebox.show so that the message will show above other macro-opened Access forms
        '***End of Comet Standard Main Header

        'no datestamp on loader logfile: 2010-09-18
        Dim lsLogMessages As String
        Dim lsLogMessagesAppend As String
        Try

            ' Referencing frmAbout uses its default instance, which creates the form if it does
            ' not exist yet.
            lsLogMessagesAppend = frmAbout.txtMessages.Text
            If lsLogMessagesAppend = "" Then
                lsLogMessages = psText
            Else
                lsLogMessages = psText + vbNewLine + vbNewLine + lsLogMessagesAppend
            End If
            frmAbout.txtMessages.Text = lsLogMessages
            If gsLogMessages = "" Then
                ' Main logs before it sets msLoaderDPFE, so the path is looked up here for the
                ' header of the first entry.
                If msLoaderDPFE = "" Then
                    msLoaderDPFE = System.Reflection.Assembly.GetExecutingAssembly().Location 'this works in .net VB
                End If

                gsLogMessages = Format(Now(), "yyyy-MMM-dd HH:mm:ss") + " Launching Comet app file " + msLoaderDPFE _
                    + vbCrLf + vbCrLf + psText
            Else
                gsLogMessages = gsLogMessages + vbCrLf + vbCrLf + psText
            End If  'already logging
        Catch ex As Exception

            Exit Sub
        End Try
    End Sub

End Module
