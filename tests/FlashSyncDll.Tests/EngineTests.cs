/*
 * Each test gets two empty folders, "one" and "two", under its own temporary root, builds engines
 * through NewEngine and either runs the full Sync sequence or calls the engine's steps by hand.
 * The tests then check file contents with Read, the events recorded in m_aEvents and the
 * WorkStatus positions in m_aPositions. xUnit makes a new instance for every test, so the
 * constructor creates the folders and Dispose removes the whole tree. The assembly attribute makes
 * the tests run one at a time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using FlashCan;
using FlashSyncDll;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class EngineTests : IDisposable
{
    private const string LIB = "FSync_test.dat";
    /// <summary>
    /// The GUID in "N" format is 32 hex digits without hyphens, so every test instance has its own
    /// root folder.
    /// </summary>
    private readonly string m_sRoot = Path.Combine(Path.GetTempPath(), "fsync-" + Guid.NewGuid().ToString("N"));
    private readonly string m_sDir1;
    private readonly string m_sDir2;
    /// <summary>
    /// Entries are "kind relative-path", for example "added two/sub/b.txt", built by the handlers
    /// in NewEngine.
    /// </summary>
    private readonly List<string> m_aEvents = new List<string>();
    private readonly List<int> m_aPositions = new List<int>();

    public EngineTests()
    {
        m_sDir1 = Directory.CreateDirectory(Path.Combine(m_sRoot, "one")).FullName;
        m_sDir2 = Directory.CreateDirectory(Path.Combine(m_sRoot, "two")).FullName;
    }

    public void Dispose()
    {
        // The recursive delete also removes any library files the engine wrote into either folder.
        Directory.Delete(m_sRoot, true);
    }

    /// <summary>
    /// Confirm_GLOBALCANCELSTATE returns true whatever GLOBALCANCELSTATE holds. No message box
    /// appears, and every cancel check the engine makes counts as confirmed.
    /// </summary>
    private sealed class AlwaysCancel : CUserCancel
    {
        public bool GLOBALCANCELSTATE { get; set; }
        public bool Confirm_GLOBALCANCELSTATE() { return true; }
    }

    /// <summary>
    /// By default copying is allowed both ways and deleting is not. Every += goes through the event
    /// provider and advises its own sink.
    /// </summary>
    private CSyncEngine NewEngine(bool bCopyTo1 = true, bool bCopyTo2 = true, bool bDeleteFrom1 = false, bool bDeleteFrom2 = false)
    {
        CSyncEngine oEngine = new CSyncEngine();
        oEngine.LibName = LIB;
        oEngine.Path1 = m_sDir1;
        oEngine.Path2 = m_sDir2;
        oEngine.AllowCopyToDir1 = bCopyTo1;
        oEngine.AllowCopyToDir2 = bCopyTo2;
        oEngine.AllowDeleteFromDir1 = bDeleteFrom1;
        oEngine.AllowDeleteFromDir2 = bDeleteFrom2;
        oEngine.FileAdded += (ref string p) => m_aEvents.Add("added " + Rel(p));
        oEngine.FileModified += (ref string p) => m_aEvents.Add("modified " + Rel(p));
        oEngine.FileDeleted += (ref string p) => m_aEvents.Add("deleted " + Rel(p));
        oEngine.FileError += (ref string p, ref short e, ref string d) => m_aEvents.Add("error " + Rel(p));
        // Only the first argument is kept; the first-sync test expects the last one reported to be
        // -1.
        oEngine.WorkStatus += (ref int i, ref int n, ref string s) => m_aPositions.Add(i);
        return oEngine;
    }

    /// <summary>
    /// The steps of frmMain.DoSync without its folder options.
    /// </summary>
    private bool Sync(CSyncEngine oEngine)
    {
        // IsFirstSynch is read before LoadLibs and picks SuperSynchronize for a first run.
        // SaveLibs runs only when the sync returns true, so a cancelled run still counts as a
        // first sync afterwards.
        bool bFirst = oEngine.IsFirstSynch();
        oEngine.LoadLibs();
        bool bCheck = true;
        // true asks for a locked-file check; the assert then fails the test if any file was
        // locked.
        oEngine.LoadPhysicalDirs(ref bCheck);
        Assert.False(oEngine.WerePhysicalFilesLocked());
        bool bDone = bFirst ? oEngine.SuperSynchronize() : oEngine.Synchronize();
        if (bDone) oEngine.SaveLibs();
        return bDone;
    }

    private string Rel(string sPath)
    {
        // The root plus one separator is cut off, so "<root>/two/a.txt" becomes "two/a.txt".
        // Backslashes become slashes so the expected strings match on every platform.
        return sPath.Substring(m_sRoot.Length + 1).Replace('\\', '/');
    }

    private static void Write(string sDir, string sRel, string sText, int iAgeSeconds = 0)
    {
        string sPath = Path.Combine(sDir, sRel);
        Directory.CreateDirectory(Path.GetDirectoryName(sPath));
        File.WriteAllText(sPath, sText);
        // iAgeSeconds moves the write time into the past; a file written with 100 is 100 seconds
        // older than one written with the default 0.
        File.SetLastWriteTimeUtc(sPath, DateTime.UtcNow.AddSeconds(-iAgeSeconds));
    }

    private static string Read(string sDir, string sRel)
    {
        string sPath = Path.Combine(sDir, sRel);
        // A missing file gives null, so tests assert absence with Assert.Null.
        return File.Exists(sPath) ? File.ReadAllText(sPath) : null;
    }

    [Fact]
    public void FirstSyncCopiesOneSidedFilesAndNewerVersionsWhereAllowed()
    {
        Write(m_sDir1, "a.txt", "new a");
        Write(m_sDir2, "a.txt", "old", 100);
        Write(m_sDir1, "sub/b.txt", "b");
        Write(m_sDir2, "c.txt", "c");
        Directory.CreateDirectory(Path.Combine(m_sDir1, "empty"));
        // With copies to one blocked, c.txt stays only in two. The newer a.txt in one overwrites
        // two's copy and raises "modified", and b.txt raises "added". The empty folder is created
        // in two without any event.
        CSyncEngine oEngine = NewEngine(bCopyTo1: false);
        Assert.True(oEngine.IsFirstSynch());
        Assert.False(oEngine.IsBadSynch());

        Assert.True(Sync(oEngine));

        Assert.Equal("new a", Read(m_sDir2, "a.txt"));
        Assert.Equal("b", Read(m_sDir2, "sub/b.txt"));
        Assert.True(Directory.Exists(Path.Combine(m_sDir2, "empty")));
        Assert.Null(Read(m_sDir1, "c.txt"));
        Assert.Equal(new[] { "modified two/a.txt", "added two/sub/b.txt" }, m_aEvents);
        Assert.Equal(-1, m_aPositions[m_aPositions.Count - 1]);
        Assert.True(oEngine.GetAverageKBPS2() > 0);
        // Nothing was copied into one, so its rate is 0.
        Assert.Equal(0, oEngine.GetAverageKBPS1());
        Assert.False(oEngine.IsFirstSynch());
    }

    [Fact]
    public void LaterSyncCarriesAddsChangesAndDeletesAsTheOptionsAllow()
    {
        Write(m_sDir1, "gone1.txt", "x", 100);
        Write(m_sDir1, "gone2.txt", "y", 100);
        Write(m_sDir1, "change.txt", "old", 100);
        Write(m_sDir2, "only2.txt", "kept back", 100);
        // The first run copies only from one to two, so only2.txt is never in one. The second run
        // allows copies both ways and deletes from two only.
        Assert.True(Sync(NewEngine(bCopyTo1: false)));
        File.Delete(Path.Combine(m_sDir1, "gone1.txt"));
        File.Delete(Path.Combine(m_sDir2, "gone2.txt"));
        Write(m_sDir2, "change.txt", "changed in two");
        Write(m_sDir1, "added.txt", "new");
        m_aEvents.Clear();

        Assert.True(Sync(NewEngine(bDeleteFrom2: true)));

        Assert.Null(Read(m_sDir2, "gone1.txt"));
        // The delete in two cannot be carried to one, and the file is not copied back to two
        // either.
        Assert.Equal("y", Read(m_sDir1, "gone2.txt"));
        Assert.Null(Read(m_sDir2, "gone2.txt"));
        Assert.Equal("changed in two", Read(m_sDir1, "change.txt"));
        Assert.Equal("new", Read(m_sDir2, "added.txt"));
        Assert.Null(Read(m_sDir1, "only2.txt"));
        // Sorting makes the check independent of the order the engine raises events in.
        m_aEvents.Sort();
        Assert.Equal(new[] { "added two/added.txt", "deleted two/gone1.txt", "modified one/change.txt" }, m_aEvents);
    }

    [Fact]
    public void AFileChangedOnBothSidesTakesTheNewer()
    {
        Write(m_sDir1, "a.txt", "same", 100);
        Assert.True(Sync(NewEngine()));
        // Both sides changed after the saved run; ages 50 and 10 make two's copy the newer one.
        Write(m_sDir1, "a.txt", "older change", 50);
        Write(m_sDir2, "a.txt", "newer change", 10);

        Assert.True(Sync(NewEngine()));

        Assert.Equal("newer change", Read(m_sDir1, "a.txt"));
        Assert.Equal("newer change", Read(m_sDir2, "a.txt"));
    }

    [Fact]
    public void ExcludedFoldersTypesAndTheLibraryStayWhereTheyAre()
    {
        Write(m_sDir1, "Temp/Deep/a.txt", "a");
        Write(m_sDir1, "keep/b.doc", "b");
        Write(m_sDir1, "keep/c.txt", "c");
        Assert.True(Sync(NewEngine()));
        m_aEvents.Clear();
        File.Delete(Path.Combine(m_sDir1, "keep/c.txt"));
        CSyncEngine oEngine = NewEngine(bDeleteFrom2: true);
        // The patterns start with the separator and differ in case from "Temp" and "e.tmp". The
        // asserts expect keep's delete and add to stay in one and ".TMP" to exclude e.tmp.
        oEngine.FolderExclusions = Path.DirectorySeparatorChar + "temp|" + Path.DirectorySeparatorChar + "keep";
        oEngine.ExtExclusions = ".TMP";
        Write(m_sDir1, "keep/d.txt", "d");
        Write(m_sDir1, "e.tmp", "e");

        Assert.True(Sync(oEngine));

        Assert.Equal("c", Read(m_sDir2, "keep/c.txt"));
        Assert.Null(Read(m_sDir2, "keep/d.txt"));
        Assert.Null(Read(m_sDir2, "e.tmp"));
        // The library name contains "FSync", so this checks that the library does not list its own
        // file.
        Assert.DoesNotContain("FSync", File.ReadAllText(Path.Combine(m_sDir2, LIB)));
        Assert.Empty(m_aEvents);
    }

    [Fact]
    public void OneLibraryAloneIsABadFirstSync()
    {
        // An empty library in one alone makes the engine report a bad sync that is still a first
        // sync.
        File.WriteAllText(Path.Combine(m_sDir1, LIB), "");
        CSyncEngine oEngine = NewEngine();

        Assert.True(oEngine.IsBadSynch());
        Assert.True(oEngine.IsFirstSynch());
    }

    [Fact]
    public void ALockedFileIsReportedOnlyWhenAskedFor()
    {
        Write(m_sDir2, "open.txt", "busy");
        CSyncEngine oEngine = NewEngine();
        // FileShare.None keeps the file locked while both loads run; with the check off the lock
        // goes unreported.
        using (new FileStream(Path.Combine(m_sDir2, "open.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None))
        {
            bool bCheck = false;
            oEngine.LoadPhysicalDirs(ref bCheck);
            Assert.False(oEngine.WerePhysicalFilesLocked());
            bCheck = true;
            oEngine.LoadPhysicalDirs(ref bCheck);
            Assert.True(oEngine.WerePhysicalFilesLocked());
        }
    }

    [Fact]
    public void ACancelConfirmedByTheUserStopsTheRun()
    {
        Write(m_sDir1, "a.txt", "a");
        CSyncEngine oEngine = NewEngine();
        oEngine.UserCancel = new AlwaysCancel();

        // The confirmed cancel makes Sync return false, so nothing is copied and SaveLibs never
        // runs.
        Assert.False(Sync(oEngine));

        Assert.Null(Read(m_sDir2, "a.txt"));
        Assert.True(oEngine.IsFirstSynch());
    }

    [Fact]
    public void AFailedCopyIsReportedAndTriedAgainAtTheNextSync()
    {
        Write(m_sDir1, "x/a.txt", "a");
        Write(m_sDir1, "b.txt", "b");
        // A file named x in two stands where the copy needs folder x. Copying x/a.txt fails with a
        // FileError, while b.txt is still copied and the run returns true.
        Write(m_sDir2, "x", "a file where Location 1 has a folder");

        Assert.True(Sync(NewEngine(bCopyTo1: false)));
        Assert.Contains("error two/x/a.txt", m_aEvents);
        Assert.Equal("b", Read(m_sDir2, "b.txt"));

        File.Delete(Path.Combine(m_sDir2, "x"));
        // With the blocking file gone the next run copies x/a.txt, so the failed copy was not
        // recorded as done.
        Assert.True(Sync(NewEngine(bCopyTo1: false)));
        Assert.Equal("a", Read(m_sDir2, "x/a.txt"));
    }

    [Fact]
    public void DeletedFoldersAreDeletedFromTheOtherLocationWithWhatWasAddedToThem()
    {
        Write(m_sDir1, "old/a.txt", "a", 100);
        Write(m_sDir1, "old/inner/b.txt", "b", 100);
        Assert.True(Sync(NewEngine()));
        Directory.Delete(Path.Combine(m_sDir1, "old"), true);
        Write(m_sDir2, "old/added.txt", "new in two");
        m_aEvents.Clear();
        CSyncEngine oEngine = NewEngine(bDeleteFrom2: true);
        // The steps run by hand in this order: LoadLibs, LoadPhysicalDirs, ForceMarkDelete,
        // Synchronize, then the two deleted-folder steps.
        oEngine.LoadLibs();
        bool bCheck = true;
        oEngine.LoadPhysicalDirs(ref bCheck);

        // The result is a boxed VARIANT; Equals passes only if it unboxes to an int of value 2.
        Assert.Equal(2, oEngine.FixForRenamedFolders_ForceMarkDelete());
        Assert.True(oEngine.Synchronize());
        Assert.True(oEngine.FixForDeletedFoldersPrelim());
        Assert.True(oEngine.FixForDeletedFoldersCarryOut());

        // The folder goes from two together with added.txt, which was created there after the
        // saved run.
        Assert.False(Directory.Exists(Path.Combine(m_sDir2, "old")));
        Assert.False(Directory.Exists(Path.Combine(m_sDir1, "old")));
        Assert.Contains("deleted two/old", m_aEvents);
    }

    [Fact]
    public void ARenamedFolderIsRenamedInTheOtherLocationWithoutCopying()
    {
        Write(m_sDir1, "before/a.txt", "a", 100);
        Write(m_sDir1, "before/sub/b.txt", "bb", 100);
        Assert.True(Sync(NewEngine()));
        Directory.Move(Path.Combine(m_sDir1, "before"), Path.Combine(m_sDir1, "after"));
        m_aEvents.Clear();
        CSyncEngine oEngine = NewEngine(bDeleteFrom2: true);
        oEngine.LoadLibs();
        bool bCheck = true;
        oEngine.LoadPhysicalDirs(ref bCheck);

        // The rename is handled before Synchronize. No add or delete events are expected, although
        // after/sub/b.txt must exist in two.
        Assert.True(oEngine.FixForRenamedFolders());
        Assert.True(oEngine.Synchronize());

        Assert.Equal("bb", Read(m_sDir2, "after/sub/b.txt"));
        Assert.False(Directory.Exists(Path.Combine(m_sDir2, "before")));
        Assert.Empty(m_aEvents);
    }

    [Fact]
    public void EventsStillArriveAfterEveryHandlerWasRemovedAndAddedAgain()
    {
        Write(m_sDir1, "a.txt", "a");
        CSyncEngine oEngine = new CSyncEngine();
        __CSyncEngine_FileAddedEventHandler oFirst = (ref string p) => m_aEvents.Add("first");
        __CSyncEngine_FileAddedEventHandler oSecond = (ref string p) => m_aEvents.Add("second");
        // Removing a handler while no sink is connected does nothing.
        oEngine.FileError -= (ref string p, ref short e, ref string d) => { };
        oEngine.FileDeleted -= (ref string p) => { };
        oEngine.FileModified -= (ref string p) => { };
        oEngine.WorkStatus -= (ref int i, ref int n, ref string s) => { };
        // Two sinks are advised and then both removed. Removing the last one clears the connection
        // point and the list, so the third remove finds no list and does nothing. The final add
        // then reconnects through Init.
        oEngine.FileAdded += oFirst;
        oEngine.FileAdded += oSecond;
        oEngine.FileAdded -= oFirst;
        oEngine.FileAdded -= oSecond;
        oEngine.FileAdded -= oSecond;
        oEngine.FileAdded += oSecond;
        oEngine.LibName = LIB;
        oEngine.Path1 = m_sDir1;
        oEngine.Path2 = m_sDir2;
        oEngine.AllowCopyToDir2 = true;
        bool bCheck = false;
        // No LoadLibs call is made; SuperSynchronize runs after the physical load alone.
        oEngine.LoadPhysicalDirs(ref bCheck);

        Assert.True(oEngine.SuperSynchronize());

        // Only "second" arrives, which shows that the reconnected sink delivers events and that
        // the removed first handler does not.
        Assert.Equal(new[] { "second" }, m_aEvents);
    }
}
