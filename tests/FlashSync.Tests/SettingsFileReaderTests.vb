Imports System.IO
Imports FlashSync

''' <summary>
''' Each test gets a temporary folder of its own, and Dispose deletes it.
''' </summary>
Public Class SettingsFileReaderTests
    Implements IDisposable

    Private ReadOnly m_sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "fsset-" & Guid.NewGuid.ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_sDir, True)
    End Sub

    <Fact>
    Public Sub NamesMatchWithoutCaseAndValuesKeepTheirOrder()
        Dim sFile As String = Path.Combine(m_sDir, "a.cfg")
        ' The comment comes before any section, so it is ignored; values split at the first "=",
        ' so "C:\x=y" stays whole; t1 before t0 shows that order follows the file, not the keys.
        File.WriteAllText(sFile, "; a comment" & vbNewLine & "[Settings]" & vbNewLine & "Dir1=C:\x=y" & vbNewLine & _
                                 "[ExcludeTypes]" & vbNewLine & "t1=.DOC" & vbNewLine & "t0=.TMP" & vbNewLine)
        Dim oReader As New CSettingsFileReader(sFile, False)

        Assert.Equal("C:\x=y", oReader.GetValue("settings", "dir1", ""))
        Assert.Equal("none", oReader.GetValue("settings", "Dir2", "none"))
        Assert.Equal("none", oReader.GetValue("missing", "Dir1", "none"))
        Assert.Equal(New String() {".DOC", ".TMP"}, oReader.AllValuesInSection("excludetypes").Cast(Of String).ToArray)
        ' A missing section gives an empty collection, not Nothing.
        Assert.Empty(oReader.AllValuesInSection("ExcludeFolders"))
        Assert.False(oReader.IsDirty)
    End Sub

    <Fact>
    Public Sub IsDirtyOnlyWhenTheContentsChange()
        Dim sFile As String = Path.Combine(m_sDir, "b.cfg")
        File.WriteAllText(sFile, "[recent]" & vbNewLine & "f1=one" & vbNewLine & "f2=two" & vbNewLine)
        Dim oReader As New CSettingsFileReader(sFile)

        ' A Nothing key clears the section, and ToText leaves the empty section out, so the text
        ' differs from the saved snapshot.
        oReader.SetValue("recent", Nothing, Nothing)
        Assert.Empty(oReader.AllValuesInSection("recent"))
        Assert.True(oReader.IsDirty)
        oReader.SetValue("recent", "f1", "one")
        oReader.SetValue("recent", "f2", "two")
        ' The cleared section keeps its place, so adding the same keys back in the same order
        ' rebuilds identical text.
        Assert.False(oReader.IsDirty)
        oReader.SetValue("recent", "f2", "three")
        Assert.True(oReader.IsDirty)
    End Sub

    <Fact>
    Public Sub SaveWritesTheOutputFileOnlyOnceOneIsSet()
        Dim sFile As String = Path.Combine(m_sDir, "new.cfg")
        Dim oReader As New CSettingsFileReader(sFile, False)
        Assert.False(File.Exists(sFile))
        oReader.SetValue("settings", "Id", "42")

        ' Save needs OutputFilename; the file the reader was built from is never used as the
        ' target.
        Assert.Throws(Of SettingsFileReaderNotInitializedException)(Sub() oReader.Save())
        oReader.OutputFilename = Path.Combine(m_sDir, "copy.cfg")
        oReader.Save()

        Assert.False(oReader.IsDirty)
        ' Saving to copy.cfg leaves the original path still unwritten.
        Assert.False(File.Exists(sFile))
        Assert.Equal("42", New CSettingsFileReader(oReader.OutputFilename).GetValue("Settings", "ID", ""))
        Dim sCreated As String = Path.Combine(m_sDir, "created.cfg")
        ' Here bCreate defaults to True, so the missing file is created empty.
        Dim oCreated As New CSettingsFileReader(sCreated)
        Assert.True(File.Exists(sCreated))
    End Sub

End Class
