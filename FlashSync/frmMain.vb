Option Explicit On 

Imports System.Text

Imports FlashCan
Imports System.IO

Public Class frmMain

    'Holds the sync config/settings file. Assigned in NewSyncFile
    'or OpenSyncFile and used in cmdStart_Click to write the config before a sync
    Private m_oSyncFile As CSettingsFileReader
    'Used to allow user to cancel script in the middle of a sync
    Private m_oUserCancel As New CUserCancel
    'Used to write a log file for this session
    Private m_oLog As CLog

    Private m_bBusy                     As Boolean
    Private m_bWithErrors               As Boolean

    Private WithEvents m_oFlashSync As FlashSyncDll.CSyncEngine

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

#Region " Text Box Management Code "
    Private Sub frmMain_Closing(ByVal sender As Object, _
                                ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' In auto mode the form closes without prompting or saving anything.
        If g_bAutoMode Then
            Exit Sub
        End If

        Dim vAns As MsgBoxResult

        ' While a sync runs, closing only asks it to stop and keeps the form open. The user has to
        ' close again once the run has ended.
        If Me.Busy Then

            'User tried to close while syc is running. Cancel sync.
            m_oUserCancel.GLOBALCANCELSTATE = True
            e.Cancel = True

        Else

            'Commit Text Boxes to config file
            CommitControls()

            'Prompt user to save config file
            vAns = SaveChangesPrompt()

            ' Cancel keeps the form open and skips storing AutoOpen. Yes and No both let it close.
            If vAns = MsgBoxResult.Yes Then
                SaveSyncFile()
            End If

            If vAns = MsgBoxResult.Cancel Then
                e.Cancel = True
                Exit Sub
            Else
                'Remember autoOpen status
                g_oSettings.SetValue("settings", "AutoOpen", Me.mnuFileOpenLastOption.Checked.ToString())
            End If

        End If

    End Sub

    'NewSyncFile takes the full path that represents a file with contents
    'that don't exist, then writes the file and refreshes the screen.
    Private Sub NewSyncFile(ByVal sFile As String)

        'This function assumes that the config file does NOT exist
        m_oSyncFile = New CSettingsFileReader(sFile, False)
        'This configures the config file to be written to disk when
        'm_oSyncFile.Save is called
        m_oSyncFile.OutputFilename = sFile
        'Establish a unique id for this library for this config file
        'This is useful when there are syncs between multiple dirs
        m_oSyncFile.SetValue("settings", "Id", System.Guid.NewGuid.ToString)

        'Refresh GUI and make controls available for use
        RefreshControls() 'Gets text boxes from config
        WakeUpControls() 'Makes stuff visible
        Me.Text = Path.GetFileNameWithoutExtension(sFile) & " - " & _
                  System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        'Bump up this file in the nicknack file list
        RefreshRecentFileMenu(sFile)

    End Sub

    'Makes stuff already resized visible
    'Enable stuff so user can use it
    Private Sub WakeUpControls()

        ' Until this runs, the toolbar and panel are hidden and Save is disabled. That keeps Start
        ' and Save from being used with no config loaded.
        lblInit.Visible = False
        pnlToolbar.Visible = True
        pnlMain.Visible = True

        mnuFileSave.Enabled = True
        mnuFileSaveAs.Enabled = True
        mnuFileViewLog.Enabled = True

    End Sub

    'OpenSyncFile takes the full path that represents a file with contents
    'that exist, then reads the file and refreshes the screen.
    Public Sub OpenSyncFile(ByVal sFile As String)

        ' Callers catch this and show the message.
        If Not File.Exists(sFile) Then
            Throw New Exception("File does not exist")
        End If

        'Pass false to constructor so it does not create a file if
        'it does not exist. If file exists then it will read the contents
        'into m_oSyncFile.
        m_oSyncFile = New CSettingsFileReader(sFile, False)
        'This configures the config file to be written to disk when
        'm_oSyncFile.Save is called
        m_oSyncFile.OutputFilename = sFile

        'Refresh GUI and make controls available for use
        RefreshControls()
        WakeUpControls()
        Me.Text = Path.GetFileNameWithoutExtension(sFile) & " - " & _
                  System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        'bump this up in the nicknack files
        RefreshRecentFileMenu(sFile)

    End Sub

    'This sub takes an optional param of a file to be bumped to the top
    'of the list. It will ensure that the list is shortened to 4 entries
    'regardless and that duplicate entries are not added. The last file
    'is written to com_settings so the application can open the last file
    'used at startup.
    Private Sub RefreshRecentFileMenu(Optional ByVal sNewFile As String = "")

        Dim colFiles    As New Specialized.StringCollection
        Dim sFileName   As String
        Dim i           As Int32

        ' Indexes follow the File menu order in the designer: item 9 is the separator above the
        ' list and items 10 to 13 are mnuRecent1 to mnuRecent4. Adding or moving a File menu item
        ' shifts these positions and breaks the list.
        For i = 1 To 4
            'Build Collection of last 4 items in menu
            If g_oSettings.GetValue("recent", "f" & i.ToString.Trim, "").Length > 0 Then
                colFiles.Add(g_oSettings.GetValue("recent", "f" & i.ToString.Trim, ""))
            End If
            'Hide everything regardless of whether sNewFile is specified
            tmnuFile.MenuItems(9 + i).Visible = False
        Next i
        'hide item divider list
        tmnuFile.MenuItems(9).Visible = False

        'Add new entry to top of collection
        If sNewFile.Length > 0 Then
            ' Removing an existing copy before inserting keeps each path in the list once, so
            ' reopening a listed file moves it to the top instead of duplicating it.
            If colFiles.Contains(sNewFile) Then
                colFiles.Remove(sNewFile)
            End If
            colFiles.Insert(0, sNewFile)
        End If

        'Before looping, empty out values from g_oSettings
        g_oSettings.SetValue("recent", Nothing, Nothing)

        'Loop thru last 4 menu items (may include a removed item)
        If colFiles.Count > 0 Then
            ' Only the first four entries are kept. An entry pushed to fifth place by the new file
            ' is dropped, because the section was wiped above and is not rewritten. Key f1 is
            ' always the most recent file, and frmMain_Load reopens it at startup.
            For i = 1 To 4
                'If we have passed the last item already then exit For
                If i - 1 > colFiles.Count - 1 Then Exit For
                sFileName = colFiles(i - 1)
                'Add to ini so it is persistent
                g_oSettings.SetValue("recent", "f" & i.ToString.Trim, sFileName)
                'put in menu. Truncate if too long
                If sFileName.Length > 45 Then
                    ' Long paths keep their tail. A 60-character path shows as "..." plus its last
                    ' 42 characters, 45 in all. The full path stays in Tag.
                    tmnuFile.MenuItems(9 + i).Text = _
                        "..." & Microsoft.VisualBasic.Right(sFileName, 42)
                Else
                    tmnuFile.MenuItems(9 + i).Text = sFileName
                End If
                'Keep full name in Tag
                DirectCast(tmnuFile.MenuItems(9 + i), MyMenuItem).Tag = sFileName
                tmnuFile.MenuItems(9 + i).Visible = True
            Next I
            tmnuFile.MenuItems(9).Visible = True
        End If

    End Sub


    'This refreshes the control input (usually text boxes) from the values in m_oSyncFile.
    Private Sub RefreshControls()

        With m_oSyncFile

            txtLocation1.Text = .GetValue("settings", "Dir1", "")
            txtLocation2.Text = .GetValue("settings", "Dir2", "")
            chkCopyToDir2.Checked = CBool(.GetValue("settings", "CopyToDir2", Boolean.TrueString))
            chkCopyToDir1.Checked = CBool(.GetValue("settings", "CopyToDir1", Boolean.FalseString))
            chkDeleteFromDir2.Checked = CBool(.GetValue("settings", "DeleteFromDir2", Boolean.FalseString))
            chkDeleteFromDir1.Checked = CBool(.GetValue("settings", "DeleteFromDir1", Boolean.FalseString))
            chkDetectFolderDeletions.Checked = CBool(.GetValue("settings", "DetectFolderDeletions", Boolean.FalseString))
            chkDetectFolderChanges.Checked = CBool(.GetValue("settings", "DetectFolderChanges", Boolean.FalseString))
            ' Whatever was saved, rename detection starts unchecked. The checkbox is hidden in the
            ' designer, so CommitControls then writes False back to the file.
            chkDetectFolderChanges.Checked = False
            chkConfirm.Checked = CBool(.GetValue("settings", "Confirm", Boolean.TrueString))

        End With

    End Sub

    'This commits the GUI input to the values in m_oSyncFile
    Private Sub CommitControls()

        If Not m_oSyncFile Is Nothing Then
            With m_oSyncFile
                ' Each value is written only when it differs from the file, so untouched controls
                ' leave the settings as they are.
                If .GetValue("settings", "dir1", "") <> txtLocation1.Text Then
                    .SetValue("settings", "Dir1", txtLocation1.Text)
                End If
                If .GetValue("settings", "dir2", "") <> txtLocation2.Text Then
                    .SetValue("settings", "Dir2", txtLocation2.Text)
                End If
                ' A missing key reads as False here. A box that RefreshControls showed checked
                ' through its True default is therefore written out explicitly.
                If CBool(.GetValue("settings", "CopyToDir2", Boolean.FalseString)) <> chkCopyToDir2.Checked Then
                    .SetValue("settings", "CopyToDir2", chkCopyToDir2.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "CopyToDir1", Boolean.FalseString)) <> chkCopyToDir1.Checked Then
                    .SetValue("settings", "CopyToDir1", chkCopyToDir1.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "DeleteFromDir2", Boolean.FalseString)) <> chkDeleteFromDir2.Checked Then
                    .SetValue("settings", "DeleteFromDir2", chkDeleteFromDir2.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "DeleteFromDir1", Boolean.FalseString)) <> chkDeleteFromDir1.Checked Then
                    .SetValue("settings", "DeleteFromDir1", chkDeleteFromDir1.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "DetectFolderDeletions", Boolean.FalseString)) <> chkDetectFolderDeletions.Checked Then
                    .SetValue("settings", "DetectFolderDeletions", chkDetectFolderDeletions.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "DetectFolderChanges", Boolean.FalseString)) <> chkDetectFolderChanges.Checked Then
                    .SetValue("settings", "DetectFolderChanges", chkDetectFolderChanges.Checked.ToString)
                End If
                If CBool(.GetValue("settings", "Confirm", Boolean.FalseString)) <> chkConfirm.Checked Then
                    .SetValue("settings", "Confirm", chkConfirm.Checked.ToString)
                End If
            End With
        End If

    End Sub


    Private Sub SaveSyncFile()

        'Write out config: m_oSyncFile should already have output filename
        'already set from when it is created
        m_oSyncFile.Save()

    End Sub

#End Region

    Private Sub cmdStart_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles cmdStart.Click

        ' The same button starts a run and, while Busy, requests cancellation.
        If Not Me.Busy Then
            ' Settings are written to disk before the run, so the config file, including its Id,
            ' matches what the engine uses.
            CommitControls()
            SaveSyncFile()
            StartSync()
        Else
            'User is cancelling sync
            m_oUserCancel.GLOBALCANCELSTATE = True
        End If

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles MyBase.Load

        'Set captions
        Me.Text = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        mnuHelpAbout.Text = "&About " & System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        'Begin with everything but the menu hidden
        pnlToolbar.Visible = False
        pnlMain.Visible = False
        lblInit.Visible = True
        mnuFileSave.Enabled = False
        mnuFileSaveAs.Enabled = False
        mnuFileViewLog.Enabled = False

        'Remember whether we want to open last file
        mnuFileOpenLastOption.Checked = CBool(g_oSettings.GetValue("settings", "AutoOpen", _
                                                   Boolean.FalseString))

        'Make list of last files
        RefreshRecentFileMenu()

        ' Auto-open uses f1, the most recent file. A failure only shows the error and leaves the
        ' form in its empty state.
        If Not g_bAutoMode Then
            If mnuFileOpenLastOption.Checked Then
                Try
                    OpenSyncFile(g_oSettings.GetValue("recent", "f1", ""))
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
        End If

    End Sub


    ''' <summary>
    ''' If a file is loaded but not dirty, this ends without a Return and yields MsgBoxResult 0.
    ''' Callers treat that like No: nothing is saved and the action goes on.
    ''' </summary>
    Private Function SaveChangesPrompt() As MsgBoxResult

        If Not m_oSyncFile Is Nothing Then
            If m_oSyncFile.IsDirty Then
                Return MsgBox("Save changes to " & Path.GetFileNameWithoutExtension(m_oSyncFile.Filename) & "?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
            End If
        Else
            Return MsgBoxResult.No
        End If

    End Function

    Private Sub cmdExcludeFolders_Click(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) Handles cmdExcludeFolders.Click

        Dim frm         As frmExcludeFolders
        Dim iCount      As Int32
        Dim sItem       As String

        With m_oSyncFile

            Try
                frm = New frmExcludeFolders
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                'Pass array of what user already excluded 
                frm.ExcludedFolders = .AllValuesInSection("ExcludeFolders")
                'Load the tree with all the folders on disk
                frm.LoadFolders(txtLocation1.Text)
                System.Windows.Forms.Cursor.Current = Cursors.Default

                ' The section is only wiped and rewritten, as f0, f1 and so on, when the dialog
                ' returns OK. Cancel leaves the exclusions untouched.
                If frm.ShowDialog(Me) = DialogResult.OK Then

                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                    'Wipe out this section
                    .SetValue("ExcludeFolders", Nothing, Nothing)

                    'Re-add what user selected
                    iCount = 0
                    For Each sItem In frm.ExcludedFolders
                        .SetValue("ExcludeFolders", "f" & iCount.ToString.Trim, sItem)
                        iCount += 1
                    Next sItem

                End If

            Catch ex As Exception

                MsgBox(ex.ToString)

            Finally

                frm.Dispose()
                System.Windows.Forms.Cursor.Current = Cursors.Default

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Strips the "&lt;+&gt;" marker, and entries without it pass through unchanged. Nothing gives
    ''' an empty collection.
    ''' </summary>
    Private Function FixFolders(ByVal colFolders As Specialized.StringCollection) As Specialized.StringCollection

        Dim colRetVal As New Specialized.StringCollection
        Dim sFolder As String

        If Not colFolders Is Nothing Then

            For Each sFolder In colFolders
                'A <+> at the beginning means relative to the dir being synched.
                'Don't add in the <+> in this case.
                If VBLeft(sFolder, 3) = "<+>" Then
                    colRetVal.Add(VBRight(sFolder, sFolder.Length - 3))
                Else
                    'Add as-is
                    colRetVal.Add(sFolder)
                End If
            Next sFolder

        End If

        Return colRetVal

    End Function

    ''' <summary>
    ''' Every entry must start with sMask, because only sMask's length is cut off. An entry shorter
    ''' than sMask makes Substring throw.
    ''' </summary>
    Private Function MaskFolders(ByVal colFolders As Specialized.StringCollection, _
                                 ByVal sMask As String) As Specialized.StringCollection

        Dim colRetVal As New Specialized.StringCollection
        Dim sFolder As String

        If Not colFolders Is Nothing Then

            For Each sFolder In colFolders
                'Right now we assume all passed values are beneath the mask
                'i.e. sFolder starts with sMask. Should we pass a variable that has some folders
                'not above/below sMask this function will have to add some checks
                colRetVal.Add(sFolder.Substring(sMask.Length))
            Next sFolder

        End If

        Return colRetVal

    End Function

    Private Function UnMaskFolders(ByVal colFolders As Specialized.StringCollection, _
                                   ByVal sMask As String) As Specialized.StringCollection

        Dim colRetVal As New Specialized.StringCollection
        Dim sFolder As String

        If Not colFolders Is Nothing Then

            For Each sFolder In colFolders
                colRetVal.Add(UnBSlashed(sMask, False) & sFolder)
            Next sFolder

        End If

        Return colRetVal

    End Function


    Private Sub cmdExcludeTypes_Click(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles cmdExcludeTypes.Click

        Dim frm As frmExcludeTypes
        Dim iCount As Int32
        Dim sItem As String

        'Use With sub for settings file
        With m_oSyncFile

            Try
                frm = New frmExcludeTypes

                'Pass array of what user already excluded 
                frm.ExcludedFileTypes = .AllValuesInSection("ExcludeTypes")

                If frm.ShowDialog(Me) = DialogResult.OK Then

                    'Wipe out this section
                    .SetValue("ExcludeTypes", Nothing, Nothing)

                    'Re-add what user selected
                    iCount = 0
                    For Each sItem In frm.ExcludedFileTypes
                        ' Same scheme as the folder exclusions, with keys t0, t1 and so on.
                        .SetValue("ExcludeTypes", "t" & iCount.ToString.Trim, sItem)
                        iCount += 1
                    Next sItem

                End If

            Catch ex As Exception

                MsgBox(ex.ToString)

            Finally

                frm.Dispose()

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Drops the final character, which assumes a one-character delimiter. "a" and "b" with "|"
    ''' give "a|b". Nothing or an empty collection gives "".
    ''' </summary>
    Private Function SpliceItems(ByVal colItems As Specialized.StringCollection, _
                                 ByVal sDelimeter As String) As String

        If Not colItems Is Nothing Then

            Dim sb As New StringBuilder
            Dim sFolder As String

            With sb

                For Each sFolder In colItems
                    .Append(sFolder)
                    .Append(sDelimeter)
                Next sFolder

                If .Length > 0 Then .Remove(.Length - 1, 1)

            End With

            Return sb.ToString

        Else

            Return ""

        End If

    End Function

    ''' <summary>
    ''' Disables the main panel and the File menu so settings cannot change mid-run. Refresh
    ''' repaints at once because the run holds the UI thread between DoEvents calls.
    ''' </summary>
    Public Property Busy() As Boolean
        Get
            Return m_bBusy
        End Get
        Set(ByVal value As Boolean)
            m_bBusy = value
            If m_bBusy Then
                pnlMain.Enabled = False
                tmnuFile.Enabled = False  'Disable menu
                cmdStart.Text = "Cancel" 'So user can cancel script 
                Me.Refresh()
            Else
                pnlMain.Enabled = True
                tmnuFile.Enabled = True
                cmdStart.Text = "&Start"
                Me.Refresh()
            End If
        End Set
    End Property

    Public Sub StartSync(Optional ByVal bOverrideConfirm As Boolean = False)

        Try

            Me.Busy = True
            ' The log created next sits beside the config file, with the same name and a .log
            ' extension. ShowLog opens that same path, so the two must change together.
            Me.Cursor = Cursors.WaitCursor

            'Start logging
            m_oLog = New CLog(BSlashed(Path.GetDirectoryName(m_oSyncFile.Filename), False) & _
                             Path.GetFileNameWithoutExtension(m_oSyncFile.Filename) & ".log")

            ' Both folders are checked up front. The throw lands in the outer Catch, which closes
            ' the log and shows the message.
            If Not Directory.Exists(m_oSyncFile.GetValue("settings", "Dir1", "")) OrElse _
               Not Directory.Exists(m_oSyncFile.GetValue("settings", "Dir2", "")) Then
                Throw New Exception("One of the folders to sync is not valid.")
            Else
                Dim timeStarted As Date = Now
                Try
                    ' A new cancel object for each run, so a cancel request left over from an
                    ' earlier run cannot stop this one.
                    m_oUserCancel = New CUserCancelClass
                    DoSync(bOverrideConfirm)
                    m_oUserCancel = Nothing
                Catch ex As Exception
                    m_oLog.WriteError(ex, "Error during sync.")
                    MsgBox(ex.ToString)
                End Try
                m_oLog.WriteLine("Total time: " & FormatSeconds(DateDiff(DateInterval.Second, timeStarted, Now)), False)
                'Make the file more readable and smaller
                With m_oLog
                    .Flush()
                    .Close()
                    .Compact(512)
                End With
            End If

        Catch ex As Exception

            m_oLog.Close()

            MsgBox(ex.ToString)

        Finally

            ' Runs on every path, so the form always leaves the busy state, even after an error.
            Me.Cursor = Cursors.Default
            Me.Busy = False
            cmdStart.Text = "&Start"
            StatusBar.Panels(0).Text = "Done."

            ProgressBar1.Visible = False

        End Try

    End Sub

    'Physically carries out a sync by size and date
    'bOverrideConfirm = True overrides the user's prefs and makes ShowUI = False
    Public Sub DoSync(Optional ByVal bOverrideConfirm As Boolean = False)

        Const LIBNAME_BASE As String = "FSync_"
        Dim bFirstSynch   As Boolean

        m_oFlashSync = New FlashSyncDll.CSyncEngine
        ' Errors of a run that ended early are not carried into this run's summary.
        m_bWithErrors = False

        With m_oFlashSync

            m_oLog.WriteLine("Sync Started", True)

            ' The library name is built from the config's Id, so one folder can sync with several
            ' partners under separate library files. ResetLibraries deletes files by the same
            ' "FSync_" & Id & ".dat" pattern in both folders, so keep the two in step.
            .LibName = LIBNAME_BASE & m_oSyncFile.GetValue("settings", "Id", "") & ".dat"

            .UserCancel = m_oUserCancel

            .Path1 = m_oSyncFile.GetValue("settings", "Dir1", "")
            .Path2 = m_oSyncFile.GetValue("settings", "Dir2", "")

            'Excluded folders are cascaded in case somebody adds or deletes
            'folders between synchronizations. If this happens we still want
            'the folders and their subfolders to be excluded
            CascadeExcludedFolders()

            If .IsBadSynch Then
                If MsgBox("One of the folders appears to have synched " & _
                          "once before but the other does not. The folder " & _
                          "with the old synch information will be reset and " & _
                          "treated as if it were being synched for the first " & _
                          "time." & vbNewLine & vbNewLine & _
                          "Please note: if this folder is being synched with " & _
                          "multiple folders, then it is recommended that " & _
                          "you create a new config by selecting File|New." & _
                          vbNewLine & vbNewLine & _
                          "Do you wish to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation) = MsgBoxResult.No Then
                    m_oLog.WriteLine("<ABORT>", True)
                    Exit Sub
                End If
            End If

            ' Read only after the bad-synch prompt. Per that message, accepting it means the
            ' folder is treated as synched for the first time.
            bFirstSynch = .IsFirstSynch

            .AllowCopyToDir1 = CBool(m_oSyncFile.GetValue("settings", "CopyToDir1", Boolean.FalseString))
            .AllowCopyToDir2 = CBool(m_oSyncFile.GetValue("settings", "CopyToDir2", Boolean.TrueString))
            .AllowDeleteFromDir1 = CBool(m_oSyncFile.GetValue("settings", "DeleteFromDir1", Boolean.FalseString))
            .AllowDeleteFromDir2 = CBool(m_oSyncFile.GetValue("settings", "DeleteFromDir2", Boolean.FalseString))

            If Not bOverrideConfirm Then
                .ShowUI = CBool(m_oSyncFile.GetValue("settings", "Confirm", Boolean.TrueString))
            Else
                .ShowUI = False
            End If

            ' Reads the section that CascadeExcludedFolders has just rewritten, so that call must
            ' stay ahead of this line. Example: with Location 1 "C:\Data" and an entry
            ' "<+>C:\Data\Temp", FixFolders gives "C:\Data\Temp" and MaskFolders gives "\Temp";
            ' the results are then joined with "|". The text box is used here, and it matches Dir1
            ' after CommitControls.
            .FolderExclusions = SpliceItems(MaskFolders(FixFolders(m_oSyncFile.AllValuesInSection("ExcludeFolders")), txtLocation1.Text), "|")
            .ExtExclusions = SpliceItems(m_oSyncFile.AllValuesInSection("ExcludeTypes"), ",")

            .LoadLibs() 'Sub
            ' The sync runs on the UI thread. DoEvents lets a click on Cancel reach cmdStart_Click
            ' between the long steps.
            Application.DoEvents()
            If m_oUserCancel.Confirm_GLOBALCANCELSTATE Then Exit Sub
            .LoadPhysicalDirs(True) 'Sub
            Application.DoEvents()
            If m_oUserCancel.Confirm_GLOBALCANCELSTATE Then Exit Sub

            If Not .WerePhysicalFilesLocked Then

                If bFirstSynch Then 'purposefully freeze changes not modifications on first synch of a given folder
                    MsgBox("This is the first time these folders are being synchronized. Because of this no deletes will occur.")
                    If Not .SuperSynchronize Then
                        MsgBox("Synchronization was not successful.", MsgBoxStyle.Critical)
                        m_oLog.WriteLine("<ERROR> Sync Not Successful", True)
                        ' Every early exit in this method returns before SaveLibs, so the library
                        ' files keep their state from before this run.
                        Exit Sub
                    End If
                Else 'not the first synch
                    'Mark deleted folders before regular sync runs, thereby deleting dirs
                    'and corresponding lib entries. If we wait until post-sync, then the old object libs will be the only
                    'way to discover discrepancies, and they would be deleted on the next day's sync
                    If CBool(m_oSyncFile.GetValue("settings", "DetectFolderChanges", Boolean.FalseString)) Then
                        If Not .FixForRenamedFolders Then
                            m_oLog.WriteLine("<ERROR> FixForRenamedFolders Not Successful", True)
                            Exit Sub
                        End If
                    ElseIf CBool(m_oSyncFile.GetValue("settings", "DetectFolderDeletions", Boolean.FalseString)) Then
                        .FixForRenamedFolders_ForceMarkDelete()
                    End If

                    ' With both folder options on, only FixForRenamedFolders ran above. The
                    ' deletion handling below still runs.
                    If Not .Synchronize() Then Exit Sub
                    If CBool(m_oSyncFile.GetValue("settings", "DetectFolderDeletions", Boolean.FalseString)) Then
                        ' Prelim must run before CarryOut, and a failure in either stops the run.
                        If Not .FixForDeletedFoldersPrelim Then
                            m_oLog.WriteLine("<ERROR> FixForDeletedFoldersPrelim Not Successful", True)
                            Exit Sub
                        End If
                        If Not .FixForDeletedFoldersCarryOut Then
                            m_oLog.WriteLine("<ERROR> FixForDeletedFoldersCarryOut Not Successful", True)
                            Exit Sub
                        End If
                    End If
                End If 'first synch or not

                .SaveLibs() 'Sub
                m_oLog.WriteLine("Sync Complete", True)
                If m_bWithErrors Then
                    m_oLog.WriteLine("(With errors!)", True)
                    ' Cleared after logging, so the next run's summary starts without errors.
                    m_bWithErrors = False
                End If
                m_oLog.WriteLine("Avg transfer rate to Dir2 " & .GetAverageKBPS2.ToString & " KB/s", False)
                m_oLog.WriteLine("Avg transfer rate to Dir1 " & .GetAverageKBPS1.ToString & " KB/s", False)

            Else

                MsgBox("Could not start synchronization. There were files locked in one of the locations.")
                m_oLog.WriteLine("<ERROR> Could not start synchronization. There were files locked in one of the locations.", True)

            End If

        End With

    End Sub


    Private Sub mnuFileNew_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles mnuFileNew.Click

        Dim dlg As New SaveFileDialog

        With dlg
            .InitialDirectory = APP_DATA_DIR
            .Title = "New"
            .OverwritePrompt = True
            .Filter = "Cfg Files|*.cfg|All Files|*.*"
            ' Commits and prompts only after a name was chosen, so cancelling the dialog leaves
            ' the current config as it is.
            If .ShowDialog(Me) = DialogResult.OK Then
                CommitControls()
                Dim vAns As MsgBoxResult = SaveChangesPrompt()
                If vAns = MsgBoxResult.Yes Then
                    SaveSyncFile()
                End If
                If vAns <> MsgBoxResult.Cancel Then
                    NewSyncFile(.FileName)
                End If
            End If
            .Dispose()
        End With

    End Sub

    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles mnuFileOpen.Click

        Dim dlg As New OpenFileDialog

        With dlg
            .InitialDirectory = APP_DATA_DIR
            .Filter = "Cfg Files|*.cfg|All Files|*.*"
            If .ShowDialog(Me) = DialogResult.OK Then
                CommitControls()
                Dim vAns As MsgBoxResult = SaveChangesPrompt()
                If vAns = MsgBoxResult.Yes Then
                    SaveSyncFile()
                End If
                If vAns <> MsgBoxResult.Cancel Then
                    Try
                        OpenSyncFile(.FileName)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try

                End If
            End If
            .Dispose()
        End With

    End Sub

    Private Sub mnuFileSave_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles mnuFileSave.Click
        CommitControls()
        SaveSyncFile()
    End Sub

    Private Sub mnuFileSaveAs_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles mnuFileSaveAs.Click
        Dim dlg As New SaveFileDialog

        With dlg
            .InitialDirectory = APP_DATA_DIR
            .Filter = "Cfg Files|*.cfg|All Files|*.*"
            If .ShowDialog(Me) = DialogResult.OK Then
                CommitControls()
                'Tell the m_oSyncFile we are writing to a new file
                m_oSyncFile.OutputFilename = .FileName
                ' The current settings, Id included, are saved into the new file, so both configs
                ' share the same library files in the synced folders.
                m_oSyncFile.Save()
                ' Reopening points Filename, the title and the recent list at the new file.
                OpenSyncFile(.FileName)
            End If
            .Dispose()
        End With

    End Sub


    Private Sub mnuFileOpenLastOption_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles mnuFileOpenLastOption.Click

        mnuFileOpenLastOption.Checked = Not mnuFileOpenLastOption.Checked

    End Sub

    Private Sub mnuRecent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles mnuRecent4.Click, mnuRecent3.Click, _
                    mnuRecent2.Click, mnuRecent1.Click

        Try
            CommitControls()
            Dim vAns As MsgBoxResult = SaveChangesPrompt()
            If vAns = MsgBoxResult.Yes Then
                SaveSyncFile()
            End If
            If vAns <> MsgBoxResult.Cancel Then
                Try
                    OpenSyncFile(DirectCast(sender, MyMenuItem).Tag)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles mnuFileExit.Click

        Me.Close()

    End Sub


    Private Sub m_oFlashSync_WorkStatus(ByRef lCurrent As Integer, _
                                        ByRef lTotal As Integer, _
                                        ByRef sMessage As String) Handles m_oFlashSync.WorkStatus

        System.Console.WriteLine(lCurrent.ToString & "/" & lTotal.ToString & " - " & sMessage)

        ' lCurrent = -1 resets and hides the bar. lTotal = -1 leaves the bar as it is and only
        ' updates the message.
        If lCurrent = -1 Then
            If ProgressBar1.Visible Then
                ProgressBar1.Visible = False
            End If
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 100
            ProgressBar1.Value = 0
        ElseIf lTotal = -1 Then
            'do nothing
        Else
            ProgressBar1.Minimum = 0
            ' Maximum is set before Value. lCurrent must lie between 0 and lTotal, or the progress
            ' bar throws.
            ProgressBar1.Maximum = lTotal
            ProgressBar1.Value = lCurrent

            If Not ProgressBar1.Visible Then
                ProgressBar1.Visible = True
            End If
        End If

        ' Only reassigned on a change, which avoids repainting the status bar for every file.
        If StatusBar.Panels(0).Text <> sMessage Then
            StatusBar.Panels(0).Text = sMessage
        End If

    End Sub

    Private Sub m_oFlashSync_FileAdded(ByRef sFile As String) Handles m_oFlashSync.FileAdded

        m_oLog.WriteLine("File Added: " & sFile, False)

    End Sub


    Private Sub m_oFlashSync_FileDeleted(ByRef sFile As String) Handles m_oFlashSync.FileDeleted
        m_oLog.WriteLine("File Deleted: " & sFile, False)
    End Sub


    Private Sub m_oFlashSync_FileModified(ByRef sFile As String) Handles m_oFlashSync.FileModified
        m_oLog.WriteLine("File Modified: " & sFile, False)
    End Sub

    Private Sub mnuFileViewLog_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles mnuFileViewLog.Click

        Try
            ShowLog()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub txtLocation_CommandClicked(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) Handles _
                                                   txtLocation1.CommandClicked, txtLocation2.CommandClicked

        Dim fdb As New FolderBrowserDialog

        With fdb
            .Description = "Select a folder:"
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' sender must be a Button. The chosen path goes to its parent control's Text.
                DirectCast(sender, System.Windows.Forms.Button).Parent.Text = fdb.SelectedPath
            End If
            .Dispose()
        End With

    End Sub

    Private Sub mnuHelpTopics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpTopics.Click
        Process.Start("http://www.help-vendor.example")
    End Sub

    Private Sub mnuFileResetLibraries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileResetLibraries.Click
        If MsgBox("Resetting the sync libraries will allow you to " & _
                  "synchronize files that you elected to not synchronize " & _
                  "in the past. If you have deleted files since the last " & _
                  "synchronization and you wish to synchronize those " & _
                  "deletes, then it is recommended that you hit 'Cancel' " & _
                  "and run synchronization once before resetting the libraries.", MsgBoxStyle.OkCancel) = MsgBoxResult.OK Then
            ResetLibraries()
            MsgBox("The libraries have been reset. You may now " & _
                  "synchronize. If you previously had elected to keep " & _
                  "some files from synchronizing or had folders excluded " & _
                  "which are no longer excluded, the files will be " & _
                  "synchronized.")
        End If
    End Sub

    ''' <summary>
    ''' Runs under On Error Resume Next, so a missing library file in one folder does not stop the
    ''' other deletions. SetAttr to Normal comes first because Kill fails on read-only files.
    ''' </summary>
    Public Sub ResetLibraries()
        ' Commits first, so the libraries cleared are those of the folders shown on screen, not
        ' the last saved ones.
        CommitControls()
        On Error Resume Next
        SetAttr(BSlashed(m_oSyncFile.GetValue("settings", "Dir1", ""), False) & "FSync_" & m_oSyncFile.GetValue("settings", "Id", "") & ".dat", FileAttribute.Normal)
        SetAttr(BSlashed(m_oSyncFile.GetValue("settings", "Dir2", ""), False) & "FSync_" & m_oSyncFile.GetValue("settings", "Id", "") & ".dat", FileAttribute.Normal)
        Kill(BSlashed(m_oSyncFile.GetValue("settings", "Dir1", ""), False) & "FSync_" & m_oSyncFile.GetValue("settings", "Id", "") & ".dat")
        Kill(BSlashed(m_oSyncFile.GetValue("settings", "Dir2", ""), False) & "FSync_" & m_oSyncFile.GetValue("settings", "Id", "") & ".dat")
        On Error GoTo 0
    End Sub

    Public Sub ShowLog()
        Process.Start(BSlashed(Path.GetDirectoryName(m_oSyncFile.Filename), False) & _
                     Path.GetFileNameWithoutExtension(m_oSyncFile.Filename) & ".log")
    End Sub

    Private Sub m_oFlashSync_FileError(ByRef sFile As String, ByRef iErrorNumber As Short, ByRef sErrorDescription As String) Handles m_oFlashSync.FileError
        m_oLog.WriteLine("<ERROR>: " & sFile & " (" & iErrorNumber.ToString & ") " & _
                          sErrorDescription, False)
        m_bWithErrors = True
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles mnuHelpAbout.Click

        Dim sVersion As String
        ' An engine instance created only to read its version. "N/A" is shown if it cannot be
        ' created.
        Try
            Dim oFlashSync As New FlashSyncDll.CSyncEngine
            sVersion = oFlashSync.VersionNumber
            oFlashSync = Nothing
        Catch ex As Exception
            sVersion = "N/A"
        End Try

        ShowAboutMessage("FlashSync Engine Version: " & sVersion)

    End Sub

    Private Sub chkDetectFolderChanges_CheckedChanged(ByVal sender As System.Object, _
                                                      ByVal e As System.EventArgs) Handles chkDetectFolderChanges.CheckedChanged

        ' Together with chkConfirm_CheckedChanged, this keeps rename detection on only while
        ' Confirm is on.
        If chkDetectFolderChanges.Checked Then
            chkConfirm.Checked = True
        End If

    End Sub

    Private Sub chkConfirm_CheckedChanged(ByVal sender As System.Object, _
                                          ByVal e As System.EventArgs) Handles chkConfirm.CheckedChanged

        If Not chkConfirm.Checked Then
            chkDetectFolderChanges.Checked = False
        End If

    End Sub

    Private Sub lnkDetectFolderChangesInfo_LinkClicked(ByVal sender As System.Object, _
                                                       ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDetectFolderChangesInfo.LinkClicked

        MsgBox("Use this option with caution. Folder rename detection " & _
                "relies on the contents of the folder not having changed. " & _
                "Problems may arise if a folder with similar contents exists " & _
                "as the folder that has been renamed." & vbNewLine & vbNewLine & _
                "It is recommended that you leave this option off and rely on " & _
                "the normal synchronization mechanisms, which work by " & _
                "deleting the old folder in the target directory and then copying " & _
                "over the new renamed folder.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Expands each "&lt;+&gt;" entry with every folder below it, then rewrites the whole
    ''' ExcludeFolders section as f0, f1 and so on. The added subfolders carry no "&lt;+&gt;"
    ''' prefix, so they are not expanded themselves.
    ''' </summary>
    Private Sub CascadeExcludedFolders()

        Dim sFolder As String
        Dim colExclusions As Specialized.StringCollection
        ' Starts as an empty array, so Length is 0 before the first addition.
        Dim sAdditions(-1) As String

        colExclusions = m_oSyncFile.AllValuesInSection("ExcludeFolders")

        If Not colExclusions Is Nothing Then

            For Each sFolder In colExclusions

                If VBLeft(sFolder, 3) = "<+>" Then

                    Dim sClean As String = VBRight(sFolder, sFolder.Length - 3)

                    'Get all folders below this folder
                    Dim sFolders() As String = GetAllFolders(sClean)

                    If Not sFolders Is Nothing AndAlso sFolders.Length > 0 Then
                        'copy the array of subfolders to the additions
                        Dim lOriginalLength As Int32 = sAdditions.Length
                        ReDim Preserve sAdditions(sAdditions.Length + sFolders.Length - 1)
                        System.Array.Copy(sFolders, 0, sAdditions, lOriginalLength, sFolders.Length)
                    End If

                End If

            Next sFolder

            If sAdditions.Length > 0 Then
                ' A subfolder already listed, from an earlier run or another entry, is not added again.
                For Each sFolder In sAdditions
                    If Not colExclusions.Contains(sFolder) Then colExclusions.Add(sFolder)
                Next sFolder
            End If

            With m_oSyncFile
                .SetValue("ExcludeFolders", Nothing, Nothing)
                Dim iCount As Int32 = 0
                For Each sFolder In colExclusions
                    .SetValue("ExcludeFolders", "f" & iCount.ToString.Trim, sFolder)
                    iCount += 1
                Next sFolder
            End With

        End If

    End Sub

    ''' <summary>
    ''' Returns every folder beneath sStartFolder at any depth, or an empty array if it does not
    ''' exist. For A with children B and C, where B holds D, the result is B, C, then D.
    ''' </summary>
    Private Function GetAllFolders(ByVal sStartFolder As String) As String()

        If Directory.Exists(sStartFolder) Then

            Dim sFolderList() As String
            ' A folder the user may not list adds no subfolders.
            Try
                sFolderList = Directory.GetDirectories(sStartFolder)
            Catch ex As UnauthorizedAccessException
                Return New String() {}
            End Try
            Dim sSub As String
            Dim sSubFolderList() As String
            Dim lOriginalLength As Int32

            ' For Each keeps enumerating the original array. ReDim Preserve assigns a new one, so
            ' appended descendants are not visited again.
            For Each sSub In sFolderList

                sSubFolderList = GetAllFolders(sSub)
                If Not sSubFolderList Is Nothing AndAlso sSubFolderList.Length > 0 Then

                    'copy the array of subfolders to the original array

                    lOriginalLength = sFolderList.Length
                    ReDim Preserve sFolderList(sFolderList.Length + sSubFolderList.Length - 1)
                    System.Array.Copy(sSubFolderList, 0, sFolderList, lOriginalLength, sSubFolderList.Length)

                End If

            Next sSub

            Return sFolderList

        Else

            'Directory doesn't exist in parent. Could have been
            'moved in last sync or deleted.
            Return New String() {}

        End If

    End Function

    ''' <summary>
    ''' Its public Tag field hides the inherited MenuItem.Tag, so the stored path is only seen
    ''' through a MyMenuItem reference. That is why both RefreshRecentFileMenu and mnuRecent_Click
    ''' cast to it.
    ''' </summary>
    Private Class MyMenuItem
        Inherits MenuItem
        Public Tag As Object
    End Class

End Class
