Imports System.IO
Imports System.Collections.Specialized
Imports FlashSync

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so the constructor and Dispose give every test its own
''' temporary folder and its own global settings file.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' The "N" format gives the GUID as 32 hex digits without dashes, so each run gets a fresh
    ''' folder name with no separators.
    ''' </summary>
    Private ReadOnly m_sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "fsform-" & Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly m_aForms As New List(Of Form)

    Public Sub New()
        g_bAutoMode = False
        ' The reader's default bCreate of True creates App.Config empty, so each test starts with
        ' no recent files or saved options until it sets them.
        g_oSettings = New CSettingsFileReader(Path.Combine(m_sDir, "App.Config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The forms are disposed first, then the whole folder is deleted recursively, along with
        ' every configuration and log the test wrote.
        For Each frm As Form In m_aForms
            frm.Dispose()
        Next
        Directory.Delete(m_sDir, True)
    End Sub

    ''' <summary>
    ''' The New constraint lets one helper build any form; recording it in m_aForms means Dispose
    ''' frees it even when an assertion fails.
    ''' </summary>
    Private Function Shown(Of T As {Form, New})() As T
        Dim frm As New T
        m_aForms.Add(frm)
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' A configuration that the window reads back unchanged, so no save prompt comes up.
    ''' </summary>
    Private Function WriteConfig(ByVal sName As String, Optional ByVal sMore As String = "") As String
        Dim sFile As String = Path.Combine(m_sDir, sName & ".cfg")
        ' The Id equals sName, which the window's title begins with, and sMore goes after Confirm,
        ' so extra keys land in [settings] unless sMore opens a new section.
        File.WriteAllText(sFile, "[settings]" & vbNewLine & "Id=" & sName & vbNewLine & _
                                 "Dir1=" & Path.Combine(m_sDir, "one") & vbNewLine & "Dir2=" & Path.Combine(m_sDir, "two") & vbNewLine & _
                                 "CopyToDir2=True" & vbNewLine & "Confirm=False" & vbNewLine & sMore)
        Return sFile
    End Function

    <Fact>
    Public Sub AnOpenedConfigurationFillsTheWindowAndSaveWritesItBack()
        Dim sFile As String = WriteConfig("job", "CopyToDir1=True" & vbNewLine)
        Dim frm As frmMain = Shown(Of frmMain)()
        ' The label is shown before any configuration is opened and hidden once one is.
        Assert.True(frm.lblInit.Visible)

        frm.OpenSyncFile(sFile)
        Assert.False(frm.lblInit.Visible)
        Assert.StartsWith("job - ", frm.Text)
        Assert.Equal(Path.Combine(m_sDir, "one"), frm.txtLocation1.Text)
        Assert.True(frm.chkCopyToDir1.Checked)
        Assert.False(frm.chkConfirm.Checked)
        frm.txtLocation2.Text = "elsewhere"
        frm.mnuFileSave.PerformClick()

        ' A fresh reader checks the value on disk, not the copy the window holds in memory.
        Assert.Equal("elsewhere", New CSettingsFileReader(sFile).GetValue("settings", "Dir2", ""))
    End Sub

    <Fact>
    Public Sub ANewConfigurationGetsAnIdAndIsWrittenOnSave()
        Dim sFile As String = Path.Combine(m_sDir, "fresh.cfg")
        Dim frm As frmMain = Shown(Of frmMain)()

        ' NewSyncFile is not public, so it is found through reflection with the Instance and
        ' NonPublic flags.
        GetType(frmMain).GetMethod("NewSyncFile", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, New Object() {sFile})
        ' The new configuration stays in memory until the first save.
        Assert.False(File.Exists(sFile))
        frm.mnuFileSave.PerformClick()

        Dim oSaved As New CSettingsFileReader(sFile)
        ' 36 is the length of a GUID's default text form, so only the shape of the generated Id is
        ' checked, not its value.
        Assert.Equal(36, oSaved.GetValue("settings", "Id", "").Length)
        Assert.Equal("True", oSaved.GetValue("settings", "CopyToDir2", ""))
        ' The saved file becomes the first recent entry in the global settings.
        Assert.Equal(sFile, g_oSettings.GetValue("recent", "f1", ""))
    End Sub

    <Fact>
    Public Sub TheRecentListKeepsTheFourLatestFilesAndReopensOne()
        Dim frm As frmMain = Shown(Of frmMain)()
        ' Tracing the opens: after c5 the list is c5, c4, c3, c2 and c1 has dropped off; reopening
        ' c3 moves it to the front instead of adding it twice, giving c3, c5, c4, c2.
        For Each sName As String In New String() {"c1", "c2", "c3", "c4", "c5", "c3"}
            frm.OpenSyncFile(WriteConfig(sName))
        Next

        Dim aShown As New List(Of String)
        ' The recent files are expected at positions 10 to 13 of the File menu, so any change to
        ' the items above them moves these indexes.
        For i As Integer = 10 To 13
            aShown.Add(Path.GetFileName(frm.tmnuFile.MenuItems(i).Text))
        Next
        Assert.Equal(New String() {"c3.cfg", "c5.cfg", "c4.cfg", "c2.cfg"}, aShown)
        ' An empty f5 shows the list is capped at four entries.
        Assert.Equal("", g_oSettings.GetValue("recent", "f5", ""))
        ' Position 12 is the third entry, c4; clicking it reopens that file and moves it to f1.
        frm.tmnuFile.MenuItems(12).PerformClick()

        Assert.StartsWith("c4 - ", frm.Text)
        Assert.Equal(Path.Combine(m_sDir, "c4.cfg"), g_oSettings.GetValue("recent", "f1", ""))
    End Sub

    <Fact>
    Public Sub TheLastFileOpensAtStartupAndExitRemembersTheOption()
        Dim sFile As String = WriteConfig("last")
        ' Both values are set before the form is shown, so they are already in place when the
        ' window starts up.
        g_oSettings.SetValue("settings", "AutoOpen", "True")
        g_oSettings.SetValue("recent", "f1", sFile)

        Dim frm As frmMain = Shown(Of frmMain)()
        Assert.StartsWith("last - ", frm.Text)
        Assert.True(frm.mnuFileOpenLastOption.Checked)
        ' Clicking the checked option turns it off, and Exit stores that in the global settings as
        ' "False".
        frm.mnuFileOpenLastOption.PerformClick()
        frm.mnuFileExit.PerformClick()

        Assert.False(frm.Visible)
        Assert.Equal("False", g_oSettings.GetValue("settings", "AutoOpen", ""))
    End Sub

    <Fact>
    Public Sub TheBrowseButtonHandsItsParentToTheHandler()
        Dim frm As Form = Shown(Of Form)()
        Dim txt As New TextBoxWithButton
        ' The control's constructor adds only the button, so the test adds the TextBox as a form's
        ' designer would.
        txt.Controls.Add(txt.TextBox)
        frm.Controls.Add(txt)
        ' The sender is the button, and its Parent is the TextBoxWithButton, whose Text override
        ' writes the inner text box.
        AddHandler txt.CommandClicked, Sub(sender As Object, e As EventArgs) DirectCast(sender, Button).Parent.Text = "picked"

        txt.Controls.OfType(Of Button).Single.PerformClick()

        Assert.Equal("picked", txt.TextBox.Text)
    End Sub

    <Fact>
    Public Sub ExcludeFoldersShowsAndReturnsTheCheckedFolders()
        Dim sAlpha As String = Directory.CreateDirectory(Path.Combine(m_sDir, "Alpha")).FullName
        ' Beta gets a subfolder, Gamma, and Parent turns the returned Gamma path back into Beta's
        ' path.
        Dim sBeta As String = Directory.CreateDirectory(Path.Combine(m_sDir, "Beta", "Gamma")).Parent.FullName
        Dim frm As frmExcludeFolders = Shown(Of frmExcludeFolders)()
        frm.ExcludedFolders = New StringCollection
        ' Entries are kept in lower case with a "<+>" prefix, and the tree is expected to match
        ' Alpha's path regardless of case.
        frm.ExcludedFolders.Add("<+>" & sAlpha.ToLower)

        frm.LoadFolders(m_sDir)
        ' Nodes(0) is the root for m_sDir; each child's Tag holds the folder's full path.
        Dim oAlpha As TreeNode = frm.trvFolders.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) CStr(n.Tag) = sAlpha)
        Assert.True(oAlpha.Checked)
        Assert.Equal("<+>Alpha", oAlpha.Text)
        frm.trvFolders.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) CStr(n.Tag) = sBeta).Checked = True
        frm.cmdOK.PerformClick()

        Assert.Equal(DialogResult.OK, frm.DialogResult)
        ' Both lists are sorted before comparing, so their order is not tested; Beta comes back in
        ' lower case without the prefix.
        Assert.Equal(New String() {"<+>" & sAlpha.ToLower, sBeta.ToLower}.OrderBy(Function(s) s), frm.ExcludedFolders.Cast(Of String).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub ExcludeTypesRemovesTheSelectedType()
        Dim frm As frmExcludeTypes = Shown(Of frmExcludeTypes)()
        Dim colTypes As New StringCollection
        colTypes.AddRange(New String() {".DOC", ".TMP"})
        frm.ExcludedFileTypes = colTypes

        frm.lstTypes.SelectedIndex = 0
        frm.cmdRemove.PerformClick()

        Assert.Equal(New String() {".TMP"}, frm.ExcludedFileTypes.Cast(Of String).ToArray)
    End Sub

    <Fact>
    Public Sub StartSyncCopiesTheFilesButTheExcludedFoldersAndTypes()
        Dim sOne As String = Directory.CreateDirectory(Path.Combine(m_sDir, "one")).FullName
        Dim sTwo As String = Directory.CreateDirectory(Path.Combine(m_sDir, "two")).FullName
        File.WriteAllText(Path.Combine(sOne, "a.txt"), "a")
        File.WriteAllText(Path.Combine(sOne, "b.tmp"), "b")
        Dim sSkip As String = Directory.CreateDirectory(Path.Combine(sOne, "skip", "inner")).Parent.FullName
        File.WriteAllText(Path.Combine(sSkip, "inner", "c.txt"), "c")
        'Both libraries exist, so this is a later sync and no first-sync message comes up
        File.WriteAllText(Path.Combine(sOne, "FSync_sync.dat"), "")
        ' With both library files present, the run is treated as a later sync.
        File.WriteAllText(Path.Combine(sTwo, "FSync_sync.dat"), "")
        Dim frm As frmMain = Shown(Of frmMain)()
        ' The exclusion sections follow the [settings] keys, and .TMP and the skip folder with
        ' "<+>" mark what must not be copied.
        Dim sFile As String = WriteConfig("sync", "[ExcludeTypes]" & vbNewLine & "t0=.TMP" & vbNewLine & _
                                                  "[ExcludeFolders]" & vbNewLine & "f0=<+>" & sSkip & vbNewLine)
        frm.OpenSyncFile(sFile)

        frm.StartSync(True)

        Assert.Equal("a", File.ReadAllText(Path.Combine(sTwo, "a.txt")))
        Assert.False(File.Exists(Path.Combine(sTwo, "b.tmp")))
        Assert.False(Directory.Exists(Path.Combine(sTwo, "skip")))
        ' The log is written beside the configuration and takes its name, sync.log for sync.cfg.
        Assert.Contains("File Added: " & Path.Combine(sTwo, "a.txt"), File.ReadAllText(Path.Combine(m_sDir, "sync.log")))
        'The cascaded subfolder is listed once, however many runs follow
        frm.StartSync(True)
        frm.mnuFileSave.PerformClick()
        ' After saving, the marked folder keeps its place and is followed by its subfolder, which
        ' is stored without the marker.
        Assert.Equal(New String() {"<+>" & sSkip, Path.Combine(sSkip, "inner")}, New CSettingsFileReader(sFile).AllValuesInSection("ExcludeFolders").Cast(Of String).ToArray)
    End Sub

End Class
