' Shows the version on a splash-style form, then starts the program's main routine from a
' one-second timer. The flag mfInitialTimer tells the single tick handler whether a tick should
' run basMain.Main or close the form. Closing is skipped while gfStopLoadCondition is set. Buttons
' open the settings or log file in Notepad, or rerun loading.
Imports System.IO
Imports System.Windows.Forms.MessageBoxButtons
Imports System.Windows.Forms.MessageBoxIcon
Imports System.Windows.Forms.MessageBoxOptions
Imports System.Windows.Forms.MessageBoxDefaultButton

Public Class frmAbout

    ''' <summary>
    ''' Timer interval in milliseconds, so the form stays up for one second before the first tick.
    ''' </summary>
    Private Const conlTimeSplashUpBeforeClosing As Long = 1000&

    Private mfInitialTimer As Boolean = False

    Private Sub frmAbout_Load(ByVal eventSender As System.Object,
                              ByVal eventArgs As System.EventArgs) _
            Handles MyBase.Load

        lblVersion.Text = "Version " + fncReturnVersion()

        Me.Visible = True

        mfInitialTimer = True

        Timer1.Interval = conlTimeSplashUpBeforeClosing

        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object,
                           ByVal eventArgs As System.EventArgs) _
           Handles Timer1.Tick

        ' Stopping the timer first makes each arming yield one tick, so Main is not entered again
        ' by another tick while it runs.
        Timer1.Enabled = False

        If mfInitialTimer Then
            ' Cleared before Main so any later tick closes the form instead of rerunning it.
            mfInitialTimer = False
            basMain.Main()
        Else
            ' While the stop condition holds, the form stays open so the buttons can still be
            ' used.
            If gfStopLoadCondition Then
                Exit Sub
            End If
            Me.Close()
        End If

    End Sub

    Private Sub cmdCloseForm_Click(ByVal eventSender As System.Object,
                                  ByVal eventArgs As System.EventArgs) _
                           Handles cmdCloseForm.Click
        Try
            Me.Close()

        Catch excep As Exception
            MessageBox.Show(Err.Description, "Problem Closing Application", OK, MessageBoxIcon.Error, Button1, DefaultDesktopOnly, False)
        End Try

    End Sub

    Private Sub cmdOpenSettingsFile_Click(sender As Object, e As EventArgs) Handles cmdOpenSettingsFile.Click
        Try
            subOpenNotepad(gsDPFEOfTextINIFile)
        Catch ex As Exception
            Dim sHeadline As String = "Error opening settings file " + gsDPFEOfTextINIFile
            MessageBox.Show(ex.Message, sHeadline, OK, Exclamation, Button1, DefaultDesktopOnly)
        End Try
    End Sub

    Private Sub cmdTryToLoadAgain_Click(sender As Object, e As EventArgs) Handles cmdTryToLoadAgain.Click
        Try
            ' Re-arms the same path as Load, so the next tick runs Main again rather than closing.
            mfInitialTimer = True

            Timer1.Interval = conlTimeSplashUpBeforeClosing

            Timer1.Enabled = True

        Catch ex As Exception
            Timer1.Enabled = False
            subAppendToLog(ex.Message)
        End Try
    End Sub

    Private Sub cmdOpenLogFile_Click(sender As Object, e As EventArgs) Handles cmdOpenLogFile.Click
        Try
            subOpenNotepad(gsLoaderLogFileDPFE)
        Catch ex As Exception
            Dim sHeadline As String = "Error opening log file file " + gsLoaderLogFileDPFE
            MessageBox.Show(ex.Message, sHeadline, OK, Exclamation, Button1, DefaultDesktopOnly)
        End Try
    End Sub

End Class
