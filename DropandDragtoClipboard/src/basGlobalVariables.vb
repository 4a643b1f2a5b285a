Option Compare Text
Imports System.IO

Module basGlobalVariables
    ''' <summary>
    ''' Functions signal success by returning exactly this string. Any other value is an error
    ''' message to show.
    ''' </summary>
    Public Const SUCCESS As String = "** SUCCESS **"
    Public gsAppEXEDPFE As String                    'Drive, Path, Filename & Extension of this application
    Public gsCometClientRootDP_BS As String          'Drive and Path of the directory this application runs from
    Public gsDPFEOfINISettingsFile As String         'Drive, Path and Filename of Ini file with Config settings
    Public gsCometFilesRootPathBS As String          'Drive, Path of the root Comet Files directory.  i.e. CometFiles is included with this directory
    Public gsDefaultDPToOpenOnBrowse As String       'The default directory to open when browsing

    ''' <summary>
    ''' Default browse folder order: the /DefaultPath= argument, then CometPath= in the first ini
    ''' file, then in the second. Each is used only if its folder exists, otherwise the default
    ''' stays empty.
    ''' </summary>
    Public Function fncSetEXEFilenameGlobals() As String
        Try
            gsAppEXEDPFE = System.Reflection.Assembly.GetExecutingAssembly.Location

            gsCometClientRootDP_BS = Path.GetDirectoryName(gsAppEXEDPFE)
            ' Keeps a trailing backslash so file names can be appended directly, e.g. "C:\App"
            ' becomes "C:\App\".
            If Right(gsCometClientRootDP_BS, 1) <> "\" Then
                gsCometClientRootDP_BS &= "\"
            End If

            'check for the command line argument of the root Comet files path
            Dim CommandLineRootCometPath As String
            ' A command-line folder that does not exist is cleared, so the ini files are tried
            ' instead.
            CommandLineRootCometPath = fncLookupCommandLineArgument("/DefaultPath=")

            If CommandLineRootCometPath <> "" Then
                gsDefaultDPToOpenOnBrowse = CommandLineRootCometPath

                If fncDoesFolderExist(gsDefaultDPToOpenOnBrowse) <> SUCCESS Then
                    gsDefaultDPToOpenOnBrowse = ""
                End If
            End If

            'Check if the program location contains Comet.ini
            If gsDefaultDPToOpenOnBrowse = "" Then
                ' Runs only while no default has been found, so an earlier source always wins.
                gsDPFEOfINISettingsFile = gsCometClientRootDP_BS & "Comet.ini"
                If fncDoesFileExist(gsDPFEOfINISettingsFile) = SUCCESS Then

                    gsCometFilesRootPathBS = fncExtractINIValueFromFile("CometPath=", gsDPFEOfINISettingsFile, True, "")

                    'use the folder only if it exists
                    If Not fncNullOrZLSOrEmpty(gsCometFilesRootPathBS) Then
                        ' Normalised before the existence check, so the stored root always ends in
                        ' the platform's separator.
                        If Right(gsCometFilesRootPathBS, 1) <> Path.DirectorySeparatorChar Then
                            gsCometFilesRootPathBS &= Path.DirectorySeparatorChar
                        End If
                        If fncDoesFolderExist(gsCometFilesRootPathBS) = SUCCESS Then
                            gsDefaultDPToOpenOnBrowse = gsCometFilesRootPathBS
                        End If
                    End If
                End If
            End If
            ' Same lookup as above, against the second ini file.
            If gsDefaultDPToOpenOnBrowse = "" Then
                gsDPFEOfINISettingsFile = gsCometClientRootDP_BS & "CometRun.ini"
                If fncDoesFileExist(gsDPFEOfINISettingsFile) = SUCCESS Then

                    gsCometFilesRootPathBS = fncExtractINIValueFromFile("CometPath=", gsDPFEOfINISettingsFile, True, "")

                    'use the folder only if it exists
                    If Not fncNullOrZLSOrEmpty(gsCometFilesRootPathBS) Then
                        If Right(gsCometFilesRootPathBS, 1) <> Path.DirectorySeparatorChar Then
                            gsCometFilesRootPathBS &= Path.DirectorySeparatorChar
                        End If
                        If fncDoesFolderExist(gsCometFilesRootPathBS) = SUCCESS Then
                            gsDefaultDPToOpenOnBrowse = gsCometFilesRootPathBS
                        End If
                    End If
                End If
            End If

            ' Only the root falls back to C:\. The browse default can stay empty, and then the
            ' dialog picks its own start folder.
            If gsCometFilesRootPathBS = "" Then
                gsCometFilesRootPathBS = "C:\"
            End If

            Return SUCCESS

        Catch Ex As Exception
            ' Any exception becomes its message, which the caller shows instead of SUCCESS.
            Return Ex.Message
        End Try

    End Function

End Module
