Option Strict On
Imports System.IO

Module basMain

    Public g_bAutoMode As Boolean = False
    Public g_oSettings As CSettingsFileReader
    Public APP_DATA_DIR As String
    ''' <summary>
    ''' Startup order matters: the data folder must exist before the settings file inside it is
    ''' opened, and settings are saved only after either run mode returns.
    ''' </summary>
    Public Sub Main()
        System.Windows.Forms.Application.EnableVisualStyles()
        Application.DoEvents()

        'Get the user's data dir, then check for the existence of our app folder
        APP_DATA_DIR = BSlashed(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & _
                                System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        ' CreateDirectory comes first because the settings file below lives in this folder.
        If Not Directory.Exists(APP_DATA_DIR) Then Directory.CreateDirectory(APP_DATA_DIR)

        '=== Kick-start the user's settings
        g_oSettings = New CSettingsFileReader(BSlashed(APP_DATA_DIR) & "App.Config")
        g_oSettings.OutputFilename = g_oSettings.Filename

        'If invoked from the command line, then disable UI overhead for efficiency -- note that
        'the automatic flag must be set before the main form is loaded because the main form
        'checks the value when it loads
        If GetCommandLineSwitch("s", True) = "s" Then
            g_bAutoMode = True

            ' There is no Application.Run here, so the form lives only while these calls run and
            ' is disposed once the sync and the optional log view return.
            Dim obj As New frmMain
            obj.Show()
            ' /f takes its value from the next argument; without /f, Nothing is passed.
            obj.OpenSyncFile(GetCommandLineSwitch("f"))
            Call obj.StartSync(True)
            'Give the folks the option to see the log once the sync is done
            'in case they must view it
            If GetCommandLineSwitch("v", True) = "v" Then
                ' Any failure while showing the log is swallowed so the unattended run still
                ' reaches Dispose and the settings save.
                Try
                    obj.ShowLog()
                Catch
                End Try
            End If
            obj.Dispose()
            obj = Nothing
        Else
            System.Windows.Forms.Application.Run(New frmMain)
        End If

        ' This runs after both branches, so settings are saved in automatic and interactive mode
        ' alike.
        g_oSettings.Save()


    End Sub


End Module
