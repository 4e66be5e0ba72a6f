/*
 * Keeps two folder trees in step by checking each one against a library file saved in its own root
 * after the last sync. LoadLibs fills each Location's Lib and LibDirs, and LoadPhysicalDirs fills
 * Phys and PhysDirs. The FixFor steps may then rename or delete folders and adjust those tables,
 * and Synchronize or SuperSynchronize builds a list of SyncAction objects that CarryOut performs
 * one by one. SaveLibs then scans again and writes the new libraries, applying the Retry entries
 * that CarryOut recorded. The planners read whatever Lib and Phys held when they were last loaded,
 * and progress, errors and file changes go straight to the sinks advised on m_oConnectionPoint.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using FlashCan;
using VBA;

namespace FlashSyncDll
{
    /// <summary>
    /// The sync engine. Each location keeps a library file (LibName) of what it held after the
    /// last sync: its folders, and each file's relative path, size and last-write time. Comparing
    /// each location with its library tells what was added, changed or deleted since. The engine
    /// is its own connection point container: its events go through a __CSyncEngine_EventProvider
    /// to the advised sinks.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("4F9B3786-68A1-4A2A-9F45-44233930C577")]
    [ComSourceInterfaces("FlashSyncDll.__CSyncEngine\x0000\x0000")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class CSyncEngineClass : _CSyncEngine, CSyncEngine, __CSyncEngine_Event, UCOMIConnectionPointContainer
    {
        /// <summary>
        /// Last-write times closer than this count as equal: FAT drives keep two-second times.
        /// </summary>
        private const long TIME_TOLERANCE = 2 * TimeSpan.TicksPerSecond;

        /// <summary>
        /// One file as seen in a library or a scan: Path is relative to the location root, Size is
        /// in bytes, and Ticks is the UTC last-write time in ticks, read from FileInfo by
        /// ScanFolder or parsed back from a library line.
        /// </summary>
        private sealed class FileEntry
        {
            public string Path;
            public long Size;
            public long Ticks;
        }

        /// <summary>
        /// One side of the sync: its library and what its folder holds, both keyed by relative
        /// path without case.
        /// </summary>
        private sealed class Location
        {
            /// <summary>
            /// Used only in status and confirmation text, for example "Copy to Location 2: a.txt".
            /// </summary>
            public string Name;
            /// <summary>
            /// Absolute folder that relative paths are combined with; the library file also lives
            /// here.
            /// </summary>
            public string Root;
            public bool AllowCopyTo;
            public bool AllowDeleteFrom;
            /// <summary>
            /// Lib and LibDirs come from the library file (LoadLibs), while Phys and PhysDirs come
            /// from the disk scan (Scan). Each table is replaced by a new object rather than
            /// cleared, so a reference held elsewhere does not see later changes.
            /// </summary>
            public Dictionary<string, FileEntry> Lib = NewFileTable();
            public Dictionary<string, FileEntry> Phys = NewFileTable();
            public HashSet<string> LibDirs = NewFolderSet();
            public HashSet<string> PhysDirs = NewFolderSet();
            /// <summary>
            /// Library entries to drop (null) or keep (the old entry) when the libraries are
            /// saved, so that a failed copy or delete is tried again at the next sync.
            /// </summary>
            public Dictionary<string, FileEntry> Retry = NewFileTable();
            /// <summary>
            /// Filled by FixForDeletedFoldersPrelim with folders gone from this location, and read
            /// by FixForDeletedFoldersCarryOut to delete them from the other one.
            /// </summary>
            public List<string> GoneFolders = new List<string>();
            public List<string> Renamed = new List<string>();
            /// <summary>
            /// Summed by Copy over every copy into this location; KBPS divides the bytes by the
            /// elapsed time.
            /// </summary>
            public long BytesCopied;
            public long CopyTicks;
        }

        /// <summary>
        /// One planned step. Target is relative to To.Root. Source is the file to copy, or, for a
        /// delete, From's old library entry, which CarryOut stores in Retry if the delete fails.
        /// </summary>
        private sealed class SyncAction
        {
            public Location From;
            public Location To;
            public FileEntry Source;
            public string Target;
            public bool IsDelete;
            public bool IsFolder;

            /// <summary>
            /// The same text goes to WorkStatus during CarryOut and into the list that
            /// ConfirmActions shows.
            /// </summary>
            public override string ToString()
            {
                if (IsDelete) return "Delete from " + To.Name + ": " + Target;
                if (IsFolder) return "Create folder in " + To.Name + ": " + Target;
                return "Copy to " + To.Name + ": " + Target;
            }
        }

        private readonly Location m_oLoc1 = new Location { Name = "Location 1" };
        private readonly Location m_oLoc2 = new Location { Name = "Location 2" };
        /// <summary>
        /// Set by ScanFolder only when a locked-file check was asked for; LoadPhysicalDirs clears
        /// it first.
        /// </summary>
        private bool m_bLocked;
        private __CSyncEngine_EventProvider m_oEventProvider;
        /// <summary>
        /// The only connection point. Every event helper below reads its sink snapshot.
        /// </summary>
        private readonly CSyncEngineConnectionPoint m_oConnectionPoint;

        public CSyncEngineClass()
        {
            m_oConnectionPoint = new CSyncEngineConnectionPoint(this);
        }

        /// <summary>
        /// Joined to each Path to give that location's library file; IsExcluded also keeps a
        /// root-level file of this name out of every scan.
        /// </summary>
        public string LibName { get; set; }
        public CUserCancel UserCancel { get; set; }
        public string Path1 { get { return m_oLoc1.Root; } set { m_oLoc1.Root = value; } }
        public string Path2 { get { return m_oLoc2.Root; } set { m_oLoc2.Root = value; } }
        public bool AllowCopyToDir1 { get { return m_oLoc1.AllowCopyTo; } set { m_oLoc1.AllowCopyTo = value; } }
        public bool AllowCopyToDir2 { get { return m_oLoc2.AllowCopyTo; } set { m_oLoc2.AllowCopyTo = value; } }
        public bool AllowDeleteFromDir1 { get { return m_oLoc1.AllowDeleteFrom; } set { m_oLoc1.AllowDeleteFrom = value; } }
        public bool AllowDeleteFromDir2 { get { return m_oLoc2.AllowDeleteFrom; } set { m_oLoc2.AllowDeleteFrom = value; } }
        /// <summary>
        /// Shows the planned copies and deletes first; nothing is done unless the user agrees.
        /// </summary>
        public bool ShowUI { get; set; }
        /// <summary>
        /// '|'-joined folders relative to the location root, each starting with the separator.
        /// </summary>
        public string FolderExclusions { get; set; }
        /// <summary>
        /// ','-joined extensions such as ".DOC".
        /// </summary>
        public string ExtExclusions { get; set; }

        /// <summary>
        /// After this runs, IsFirstSynch reports true, and until a library is loaded or saved
        /// again, every file counts as added on its side.
        /// </summary>
        [DispId(1610809397)]
        public virtual void ResetLibs()
        {
            foreach (Location oLoc in Locations)
            {
                File.Delete(LibFile(oLoc));
                oLoc.Lib = NewFileTable();
                oLoc.LibDirs = NewFolderSet();
            }
        }
        /// <summary>
        /// Each line is tab-separated: "D\tfolder" for a folder, or "F\tpath\tsize\tticks" for a
        /// file, for example "F\tDocs\a.txt\t1200\t5000". Lines of any other shape are skipped. The
        /// current exclusions are applied here too, so a path excluded since the last save drops
        /// out of the library. A number that long.Parse cannot read throws out of this method.
        /// </summary>
        [DispId(1610809398)]
        public virtual void LoadLibs()
        {
            foreach (Location oLoc in Locations)
            {
                oLoc.Lib = NewFileTable();
                oLoc.LibDirs = NewFolderSet();
                // With no library file, this location's library stays empty, so Synchronize sees
                // every file in it as added.
                if (!File.Exists(LibFile(oLoc))) continue;
                foreach (string sLine in File.ReadAllLines(LibFile(oLoc)))
                {
                    string[] sParts = sLine.Split('\t');
                    // Split always returns at least one element, so reading sParts[0] is safe even
                    // for a blank line.
                    if (sParts[0] == "D" && sParts.Length == 2 && !IsExcluded(sParts[1], false))
                    {
                        oLoc.LibDirs.Add(sParts[1]);
                    }
                    else if (sParts[0] == "F" && sParts.Length == 4 && !IsExcluded(sParts[1], true))
                    {
                        oLoc.Lib[sParts[1]] = new FileEntry { Path = sParts[1], Size = long.Parse(sParts[2]), Ticks = long.Parse(sParts[3]) };
                    }
                }
            }
        }
        /// <summary>
        /// bCheckForLockedFiles is passed to every file of both scans. The result can be read
        /// afterwards from WerePhysicalFilesLocked. The final status uses CurrentPos -1 and
        /// MaxNumber 0, the same values used for the other end-of-work messages.
        /// </summary>
        [DispId(1610809399)]
        public virtual void LoadPhysicalDirs([In, Out, Optional, DefaultParameterValue(false)] ref bool bCheckForLockedFiles)
        {
            m_bLocked = false;
            foreach (Location oLoc in Locations)
            {
                Scan(oLoc, bCheckForLockedFiles);
            }
            Status(-1, 0, "Folders read.");
        }
        /// <summary>
        /// Scans both folders again, so each library records what the disk holds after the sync
        /// rather than what was planned. The lines are written in the same format that LoadLibs
        /// reads.
        /// </summary>
        [DispId(1610809401)]
        public virtual void SaveLibs()
        {
            foreach (Location oLoc in Locations)
            {
                Scan(oLoc, false);
                // A null Retry value drops the file from the saved library, so the next
                // Synchronize sees it as added and copies it again. A non-null value puts the old
                // entry back, so the missing file still looks deleted and its delete is planned
                // again. Phys is changed in place here, so it no longer matches the disk until the
                // next scan.
                foreach (KeyValuePair<string, FileEntry> oRetry in oLoc.Retry)
                {
                    if (oRetry.Value == null) oLoc.Phys.Remove(oRetry.Key);
                    else oLoc.Phys[oRetry.Key] = oRetry.Value;
                }
                StringBuilder sb = new StringBuilder();
                foreach (string sDir in oLoc.PhysDirs)
                {
                    sb.Append("D\t").Append(sDir).AppendLine();
                }
                foreach (FileEntry oFile in oLoc.Phys.Values)
                {
                    sb.Append("F\t").Append(oFile.Path).Append('\t').Append(oFile.Size).Append('\t').Append(oFile.Ticks).AppendLine();
                }
                File.WriteAllText(LibFile(oLoc), sb.ToString());
            }
            Status(-1, 0, "Libraries saved.");
        }
        /// <summary>
        /// A later sync: what was added or changed in one location since the last sync is copied
        /// to the other (changed on both sides: the newer wins), and what is gone from a location
        /// is deleted from the other, as the options allow.
        /// </summary>
        [DispId(1610809402)]
        public virtual bool Synchronize()
        {
            List<SyncAction> aActions = new List<SyncAction>();
            // The union of all four tables, so a path counts if either location holds it now or
            // either library listed it.
            foreach (string sRel in AllPaths(m_oLoc1.Phys, m_oLoc2.Phys, m_oLoc1.Lib, m_oLoc2.Lib))
            {
                FileEntry oFile1 = Find(m_oLoc1.Phys, sRel);
                FileEntry oFile2 = Find(m_oLoc2.Phys, sRel);
                bool bChanged1 = IsChanged(m_oLoc1, sRel);
                bool bChanged2 = IsChanged(m_oLoc2, sRel);
                if (bChanged1 || bChanged2)
                {
                    // Changed in both places to the same size and time, for example the same edit
                    // made on both sides: nothing to copy.
                    if (Same(oFile1, oFile2)) continue;
                    // When both sides changed, the newer one wins. The Ticks reads are safe
                    // because IsChanged is true only for a file present in Phys. If the times are
                    // exactly equal but the sizes differ, neither branch runs and nothing is
                    // planned. A file deleted from location 1 but edited in location 2 lands in
                    // the second branch and is copied back into location 1.
                    if (bChanged1 && (!bChanged2 || oFile1.Ticks > oFile2.Ticks))
                    {
                        PlanCopy(aActions, m_oLoc1, m_oLoc2, oFile1);
                    }
                    else if (bChanged2 && (!bChanged1 || oFile2.Ticks > oFile1.Ticks))
                    {
                        PlanCopy(aActions, m_oLoc2, m_oLoc1, oFile2);
                    }
                }
                else if (oFile1 == null && oFile2 != null && m_oLoc1.Lib.ContainsKey(sRel))
                {
                    PlanDelete(aActions, m_oLoc1, m_oLoc2, oFile2);
                }
                else if (oFile2 == null && oFile1 != null && m_oLoc2.Lib.ContainsKey(sRel))
                {
                    PlanDelete(aActions, m_oLoc2, m_oLoc1, oFile1);
                }
            }
            // Passing each library's folder set means only folders that are new since the last
            // sync get created on the other side; a folder that is in the library but missing is
            // left to the folder fixes.
            PlanFolders(aActions, m_oLoc1, m_oLoc2, m_oLoc1.LibDirs);
            PlanFolders(aActions, m_oLoc2, m_oLoc1, m_oLoc2.LibDirs);
            return CarryOut(aActions);
        }
        /// <summary>
        /// The first sync, with no deletes: a file in one location only is copied to the other,
        /// and a file in both that differs is copied from the newer side, as the options allow.
        /// </summary>
        [DispId(1610809403)]
        public virtual bool SuperSynchronize()
        {
            List<SyncAction> aActions = new List<SyncAction>();
            // Libraries are ignored here, so a file missing on one side is always treated as new
            // and never as deleted.
            foreach (string sRel in AllPaths(m_oLoc1.Phys, m_oLoc2.Phys))
            {
                FileEntry oFile1 = Find(m_oLoc1.Phys, sRel);
                FileEntry oFile2 = Find(m_oLoc2.Phys, sRel);
                if (Same(oFile1, oFile2)) continue;
                // Location 1 wins when location 2 lacks the file or location 1's copy is newer. At
                // equal ticks with different sizes, neither branch runs. A path in the union is
                // present on at least one side, so both files are never null together.
                if (oFile2 == null || (oFile1 != null && oFile1.Ticks > oFile2.Ticks))
                {
                    PlanCopy(aActions, m_oLoc1, m_oLoc2, oFile1);
                }
                else if (oFile1 == null || oFile2.Ticks > oFile1.Ticks)
                {
                    PlanCopy(aActions, m_oLoc2, m_oLoc1, oFile2);
                }
            }
            // An empty set means every folder of one side that the other side lacks is created
            // there.
            PlanFolders(aActions, m_oLoc1, m_oLoc2, NewFolderSet());
            PlanFolders(aActions, m_oLoc2, m_oLoc1, NewFolderSet());
            return CarryOut(aActions);
        }
        /// <summary>
        /// A folder that a library lists and that is gone, where a new folder in the same location
        /// holds the same files (names and sizes), was renamed: its twin in the other location is
        /// renamed the same way and the libraries follow, so nothing is copied again.
        /// </summary>
        [DispId(1610809404)]
        public virtual bool FixForRenamedFolders()
        {
            foreach (Location oLoc in Locations)
            {
                Location oOther = Other(oLoc);
                // The list is computed before any rename, while the loop below replaces LibDirs;
                // the check at 459 therefore skips a subfolder of a folder that has already been
                // renamed. A gone folder with no files in its library entry cannot be matched and
                // is skipped.
                foreach (string sGone in GoneFolders(oLoc, oOther.PhysDirs))
                {
                    string sContents = FolderContents(oLoc.Lib, sGone);
                    if (!oLoc.LibDirs.Contains(sGone) || sContents.Length == 0) continue;
                    foreach (string sNew in new List<string>(oLoc.PhysDirs))
                    {
                        // A candidate must be new on this side (not in the library), absent from
                        // the other side, and hold the same files. For example, library "Docs"
                        // holds "\a.txt|10" and disk folder "Papers" holds "\a.txt|10", so the
                        // other side's Docs is moved to Papers.
                        if (oLoc.LibDirs.Contains(sNew) || oOther.PhysDirs.Contains(sNew) || FolderContents(oLoc.Phys, sNew) != sContents) continue;
                        string sFrom = Path.Combine(oOther.Root, sGone);
                        string sTo = Path.Combine(oOther.Root, sNew);
                        try
                        {
                            // sNew may lie inside a folder that the other side does not have yet.
                            Directory.CreateDirectory(Path.GetDirectoryName(sTo));
                            Directory.Move(sFrom, sTo);
                        }
                        catch (Exception ex)
                        {
                            OnFileError(sFrom, ex);
                            // Stops at the first failed move; renames already done and their table
                            // updates stay in place.
                            return false;
                        }
                        // Renaming both libraries and the other side's scan makes the moved files
                        // match on both sides, so the next Synchronize plans neither copies nor
                        // deletes for them. This side's Phys already holds the new names.
                        foreach (Location oSide in Locations)
                        {
                            oSide.Lib = Renamed(oSide.Lib, sGone, sNew);
                            oSide.LibDirs = Renamed(oSide.LibDirs, sGone, sNew);
                        }
                        oOther.Phys = Renamed(oOther.Phys, sGone, sNew);
                        oOther.PhysDirs = Renamed(oOther.PhysDirs, sGone, sNew);
                        // Recorded on the side where the rename was found;
                        // GetRenamedFoldersCollection reports these entries.
                        oLoc.Renamed.Add(sGone + "|" + sNew);
                        // Only the first matching new folder is used for each gone folder.
                        break;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Lists the folders that a location's library lists, that are gone from it and still
        /// stand in the other.
        /// </summary>
        [DispId(1610809405)]
        public virtual bool FixForDeletedFoldersPrelim()
        {
            try
            {
                foreach (Location oLoc in Locations)
                {
                    Location oOther = Other(oLoc);
                    oLoc.GoneFolders = new List<string>();
                    foreach (string sDir in Sorted(oLoc.LibDirs))
                    {
                        if (!Directory.Exists(Path.Combine(oLoc.Root, sDir)) && Directory.Exists(Path.Combine(oOther.Root, sDir)))
                        {
                            oLoc.GoneFolders.Add(sDir);
                        }
                    }
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// Deletes the folders that FixForDeletedFoldersPrelim listed from the other location,
        /// where that direction's delete option allows.
        /// </summary>
        [DispId(1610809406)]
        public virtual bool FixForDeletedFoldersCarryOut()
        {
            foreach (Location oLoc in Locations)
            {
                Location oOther = Other(oLoc);
                // Deleting a folder that vanished from oLoc means deleting from oOther, so
                // oOther's permission applies.
                if (!oOther.AllowDeleteFrom) continue;
                foreach (string sDir in oLoc.GoneFolders)
                {
                    string sPath = Path.Combine(oOther.Root, sDir);
                    // Parents come first in GoneFolders, so a subfolder is already gone once its
                    // parent has been deleted recursively, and is skipped here.
                    if (!Directory.Exists(sPath)) continue;
                    if (IsCancelled()) return false;
                    try
                    {
                        // Removes the folder and everything below it. The first failure is
                        // reported through FileError and stops the whole method.
                        Directory.Delete(sPath, true);
                    }
                    catch (Exception ex)
                    {
                        OnFileError(sPath, ex);
                        return false;
                    }
                    // Raised once for the folder path, not once for each file inside it.
                    OnFileDeleted(sPath);
                }
            }
            return true;
        }
        [DispId(1610809415)]
        public virtual bool IsFirstSynch()
        {
            // True unless both library files exist, so a sync with one library missing also counts
            // as a first sync.
            return !(File.Exists(LibFile(m_oLoc1)) && File.Exists(LibFile(m_oLoc2)));
        }
        [DispId(1610809416)]
        public virtual bool IsBadSynch()
        {
            // True when exactly one of the two library files exists.
            return File.Exists(LibFile(m_oLoc1)) != File.Exists(LibFile(m_oLoc2));
        }
        [DispId(1610809417)]
        public virtual bool WerePhysicalFilesLocked()
        {
            return m_bLocked;
        }
        [DispId(1610809418)]
        public virtual double GetLastAverageKBPS()
        {
            // Both directions together: total bytes over total copy time.
            return KBPS(m_oLoc1.BytesCopied + m_oLoc2.BytesCopied, m_oLoc1.CopyTicks + m_oLoc2.CopyTicks);
        }
        [DispId(1610809419)]
        public virtual double GetAverageKBPS1()
        {
            return KBPS(m_oLoc1.BytesCopied, m_oLoc1.CopyTicks);
        }
        [DispId(1610809420)]
        public virtual double GetAverageKBPS2()
        {
            return KBPS(m_oLoc2.BytesCopied, m_oLoc2.CopyTicks);
        }
        /// <summary>
        /// Each item is "old|new": a folder that FixForRenamedFolders found renamed in that
        /// location.
        /// </summary>
        [DispId(1610809421)]
        public virtual void GetRenamedFoldersCollection([In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir1RenamedFolders, [In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir2RenamedFolders)
        {
            // Fresh Collection objects replace whatever the caller passed in.
            colDir1RenamedFolders = new Collection();
            colDir2RenamedFolders = new Collection();
            foreach (string sItem in m_oLoc1.Renamed) colDir1RenamedFolders.Add(sItem);
            foreach (string sItem in m_oLoc2.Renamed) colDir2RenamedFolders.Add(sItem);
        }
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1610809425)]
        public virtual string VersionNumber()
        {
            return typeof(CSyncEngineClass).Assembly.GetName().Version.ToString();
        }
        /// <summary>
        /// Marks the files of folders gone from one location as deleted there, so that
        /// Synchronize deletes them from the other location instead of copying them back. Returns
        /// the number of folders marked.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(1610809427)]
        public virtual object FixForRenamedFolders_ForceMarkDelete()
        {
            int iMarked = 0;
            foreach (Location oLoc in Locations)
            {
                Location oOther = Other(oLoc);
                foreach (string sGone in GoneFolders(oLoc, oOther.PhysDirs))
                {
                    iMarked++;
                    foreach (FileEntry oFile in new List<FileEntry>(oOther.Phys.Values))
                    {
                        if (!IsBelow(oFile.Path, sGone)) continue;
                        oLoc.Lib[oFile.Path] = oFile;
                        oOther.Lib[oFile.Path] = oFile;
                    }
                }
            }
            return iMarked;
        }

        /// <summary>
        /// Handlers added here go to the lazily created event provider; the helpers below raise
        /// events by calling the advised sinks directly.
        /// </summary>
        public event __CSyncEngine_FileErrorEventHandler FileError
        {
            add { EventProvider.add_FileError(value); }
            remove { EventProvider.remove_FileError(value); }
        }
        public event __CSyncEngine_FileDeletedEventHandler FileDeleted
        {
            add { EventProvider.add_FileDeleted(value); }
            remove { EventProvider.remove_FileDeleted(value); }
        }
        public event __CSyncEngine_FileModifiedEventHandler FileModified
        {
            add { EventProvider.add_FileModified(value); }
            remove { EventProvider.remove_FileModified(value); }
        }
        public event __CSyncEngine_FileAddedEventHandler FileAdded
        {
            add { EventProvider.add_FileAdded(value); }
            remove { EventProvider.remove_FileAdded(value); }
        }
        public event __CSyncEngine_WorkStatusEventHandler WorkStatus
        {
            add { EventProvider.add_WorkStatus(value); }
            remove { EventProvider.remove_WorkStatus(value); }
        }

        public void EnumConnectionPoints(out UCOMIEnumConnectionPoints ppEnum)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Only the __CSyncEngine IID has a connection point; any other IID gets a COMException
        /// with that HRESULT.
        /// </summary>
        public void FindConnectionPoint(ref Guid riid, out UCOMIConnectionPoint ppCP)
        {
            if (riid != typeof(__CSyncEngine).GUID)
            {
                throw new COMException("No connection point for this interface.", unchecked((int)0x80040200));
            }
            ppCP = m_oConnectionPoint;
        }

        /// <summary>
        /// Created on the first event subscription and kept for the engine's lifetime.
        /// </summary>
        private __CSyncEngine_EventProvider EventProvider
        {
            get
            {
                if (m_oEventProvider == null)
                {
                    m_oEventProvider = new __CSyncEngine_EventProvider(this);
                }
                return m_oEventProvider;
            }
        }

        /// <summary>
        /// Err is the low 16 bits of the exception's HResult; for example, 0x80070020 gives 32. The
        /// arguments are locals passed by reference, so whatever a sink writes back to them is
        /// dropped.
        /// </summary>
        private void OnFileError(string sPath, Exception ex)
        {
            short iErr = (short)(ex.HResult & 0xFFFF);
            string sDescr = ex.Message;
            foreach (__CSyncEngine oSink in m_oConnectionPoint.Sinks) oSink.FileError(ref sPath, ref iErr, ref sDescr);
        }

        private void OnFileDeleted(string sPath)
        {
            foreach (__CSyncEngine oSink in m_oConnectionPoint.Sinks) oSink.FileDeleted(ref sPath);
        }

        private void Status(int iCurrent, int iTotal, string sText)
        {
            foreach (__CSyncEngine oSink in m_oConnectionPoint.Sinks) oSink.WorkStatus(ref iCurrent, ref iTotal, ref sText);
        }

        /// <summary>
        /// The sync runs on the window's thread: this lets the window handle a click on Cancel.
        /// </summary>
        private bool IsCancelled()
        {
            Application.DoEvents();
            // With no UserCancel object set, work is never cancelled.
            return UserCancel != null && UserCancel.Confirm_GLOBALCANCELSTATE();
        }

        private Location[] Locations
        {
            // A new two-element array on each call, always location 1 first.
            get { return new[] { m_oLoc1, m_oLoc2 }; }
        }

        /// <summary>
        /// Compares references, so any Location other than m_oLoc1 maps to m_oLoc1.
        /// </summary>
        private Location Other(Location oLoc)
        {
            return oLoc == m_oLoc1 ? m_oLoc2 : m_oLoc1;
        }

        private string LibFile(Location oLoc)
        {
            return Path.Combine(oLoc.Root ?? "", LibName ?? "");
        }

        private static Dictionary<string, FileEntry> NewFileTable()
        {
            // Paths are matched without case, so "A.TXT" and "a.txt" are one entry.
            return new Dictionary<string, FileEntry>(StringComparer.OrdinalIgnoreCase);
        }

        private static HashSet<string> NewFolderSet()
        {
            return new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        }

        private static FileEntry Find(Dictionary<string, FileEntry> oTable, string sRel)
        {
            FileEntry oFile;
            // Leaves oFile null when the path is absent.
            oTable.TryGetValue(sRel, out oFile);
            return oFile;
        }

        private static bool Same(FileEntry oA, FileEntry oB)
        {
            // Both files must exist, have equal sizes, and have last-write times no more than two
            // seconds apart; for example, 10:00:00.0 and 10:00:01.9 match. Null never matches,
            // even against null.
            return oA != null && oB != null && oA.Size == oB.Size && Math.Abs(oA.Ticks - oB.Ticks) <= TIME_TOLERANCE;
        }

        /// <summary>
        /// Added or changed in this location since the last sync.
        /// </summary>
        private static bool IsChanged(Location oLoc, string sRel)
        {
            // A file missing on disk is never "changed", so deletions are handled only by the
            // delete branches of Synchronize.
            FileEntry oFile = Find(oLoc.Phys, sRel);
            return oFile != null && !Same(oFile, Find(oLoc.Lib, sRel));
        }

        private static bool IsBelow(string sRel, string sFolder)
        {
            // The separator is appended so that folder "Doc" does not claim "Docs\a.txt"; a path
            // equal to the folder itself is not below it.
            return sRel.StartsWith(sFolder + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
        }

        private static List<string> AllPaths(params Dictionary<string, FileEntry>[] aTables)
        {
            // A case-insensitive set, used here for file paths.
            HashSet<string> oPaths = NewFolderSet();
            foreach (Dictionary<string, FileEntry> oTable in aTables) oPaths.UnionWith(oTable.Keys);
            return Sorted(oPaths);
        }

        /// <summary>
        /// Shortest first, so that a folder comes before the folders below it.
        /// </summary>
        private static List<string> Sorted(IEnumerable<string> oItems)
        {
            List<string> aItems = new List<string>(oItems);
            // Equal lengths fall back to a case-insensitive ordinal compare, which makes the order
            // repeatable.
            aItems.Sort((a, b) => a.Length != b.Length ? a.Length.CompareTo(b.Length) : string.Compare(a, b, StringComparison.OrdinalIgnoreCase));
            return aItems;
        }

        /// <summary>
        /// Folders this location's library lists, that are gone from it and stand in the other.
        /// </summary>
        private static List<string> GoneFolders(Location oLoc, HashSet<string> oOtherDirs)
        {
            List<string> aGone = new List<string>();
            foreach (string sDir in Sorted(oLoc.LibDirs))
            {
                // Relies on the scanned PhysDirs sets, so it reflects the disk as of the last
                // scan.
                if (!oLoc.PhysDirs.Contains(sDir) && oOtherDirs.Contains(sDir)) aGone.Add(sDir);
            }
            return aGone;
        }

        /// <summary>
        /// The names (below the folder) and sizes of the files below a folder, sorted, one a line.
        /// </summary>
        private static string FolderContents(Dictionary<string, FileEntry> oTable, string sFolder)
        {
            List<string> aFiles = new List<string>();
            foreach (FileEntry oFile in oTable.Values)
            {
                // Each file's name relative to the folder, with the leading separator, plus its
                // size; "Docs\a.txt" with 10 bytes under "Docs" gives "\a.txt|10". No files gives
                // an empty string.
                if (IsBelow(oFile.Path, sFolder)) aFiles.Add(oFile.Path.Substring(sFolder.Length) + "|" + oFile.Size);
            }
            aFiles.Sort(StringComparer.OrdinalIgnoreCase);
            return string.Join("\n", aFiles.ToArray());
        }

        private static string Renamed(string sRel, string sOld, string sNew)
        {
            // With sOld "Docs" and sNew "Papers": "Docs\a.txt" gives "Papers\a.txt", "Docs" gives
            // "Papers", and "Docsx\b" is unchanged.
            return IsBelow(sRel, sOld) ? sNew + sRel.Substring(sOld.Length) : string.Equals(sRel, sOld, StringComparison.OrdinalIgnoreCase) ? sNew : sRel;
        }

        private static Dictionary<string, FileEntry> Renamed(Dictionary<string, FileEntry> oTable, string sOld, string sNew)
        {
            Dictionary<string, FileEntry> oResult = NewFileTable();
            foreach (FileEntry oFile in oTable.Values)
            {
                string sRel = Renamed(oFile.Path, sOld, sNew);
                // New entries are built, so the old table's entries are left as they were.
                oResult[sRel] = new FileEntry { Path = sRel, Size = oFile.Size, Ticks = oFile.Ticks };
            }
            return oResult;
        }

        private static HashSet<string> Renamed(HashSet<string> oFolders, string sOld, string sNew)
        {
            HashSet<string> oResult = NewFolderSet();
            foreach (string sDir in oFolders) oResult.Add(Renamed(sDir, sOld, sNew));
            return oResult;
        }

        /// <summary>
        /// True for the library file, a file of an excluded type, and what stands in or below an
        /// excluded folder; names are compared without case.
        /// </summary>
        private bool IsExcluded(string sRel, bool bIsFile)
        {
            // The library-name check compares the whole relative path, so only a library file at
            // the root is excluded. Path.GetExtension includes the dot, so extension entries need
            // their leading dot to match.
            if (bIsFile)
            {
                if (string.Equals(sRel, LibName, StringComparison.OrdinalIgnoreCase)) return true;
                foreach (string sExt in (ExtExclusions ?? "").Split(','))
                {
                    if (sExt.Trim().Length > 0 && string.Equals(Path.GetExtension(sRel), sExt.Trim(), StringComparison.OrdinalIgnoreCase)) return true;
                }
            }
            // Applies to files and folders alike. "\Temp\" is trimmed to "Temp", which excludes
            // "Temp" and everything below it.
            foreach (string sFolder in (FolderExclusions ?? "").Split('|'))
            {
                string sExcluded = sFolder.Trim().Trim(Path.DirectorySeparatorChar);
                if (sExcluded.Length > 0 && (string.Equals(sRel, sExcluded, StringComparison.OrdinalIgnoreCase) || IsBelow(sRel, sExcluded))) return true;
            }
            return false;
        }

        private void Scan(Location oLoc, bool bCheckForLockedFiles)
        {
            oLoc.Phys = NewFileTable();
            oLoc.PhysDirs = NewFolderSet();
            ScanFolder(oLoc, "", bCheckForLockedFiles);
        }

        /// <summary>
        /// Depth-first: the files of a folder first, then each subfolder. An excluded subfolder is
        /// neither listed nor entered. A folder that cannot be read makes Directory.GetFiles throw
        /// out of the whole scan. Progress goes out as CurrentPos 0 with MaxNumber -1, since no
        /// total is known.
        /// </summary>
        private void ScanFolder(Location oLoc, string sRel, bool bCheckForLockedFiles)
        {
            string sDir = Path.Combine(oLoc.Root, sRel);
            Status(0, -1, "Reading " + sDir);
            Application.DoEvents();
            foreach (string sFile in Directory.GetFiles(sDir))
            {
                string sFileRel = Path.Combine(sRel, Path.GetFileName(sFile));
                if (IsExcluded(sFileRel, true)) continue;
                FileInfo oInfo = new FileInfo(sFile);
                // Phys is keyed by the relative path, which is also stored inside the entry.
                oLoc.Phys[sFileRel] = new FileEntry { Path = sFileRel, Size = oInfo.Length, Ticks = oInfo.LastWriteTimeUtc.Ticks };
                if (bCheckForLockedFiles && IsLocked(sFile)) m_bLocked = true;
            }
            foreach (string sSub in Directory.GetDirectories(sDir))
            {
                string sSubRel = Path.Combine(sRel, Path.GetFileName(sSub));
                if (IsExcluded(sSubRel, false)) continue;
                oLoc.PhysDirs.Add(sSubRel);
                ScanFolder(oLoc, sSubRel, bCheckForLockedFiles);
            }
        }

        private static bool IsLocked(string sFile)
        {
            try
            {
                // Opening with FileShare.None fails while another handle is open on the file, and
                // that failure counts as locked; an access-denied error counts as locked too.
                using (new FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.None))
                {
                }
                return false;
            }
            catch (IOException)
            {
                return true;
            }
            catch (UnauthorizedAccessException)
            {
                return true;
            }
        }

        private static void PlanCopy(List<SyncAction> aActions, Location oFrom, Location oTo, FileEntry oSource)
        {
            // Without permission to copy into oTo, the file is silently left out of the plan.
            if (!oTo.AllowCopyTo) return;
            FileEntry oTarget = Find(oTo.Phys, oSource.Path);
            // If oTo already has the file under a different case, its spelling is kept as the
            // target, so the copy overwrites it rather than making a second name.
            aActions.Add(new SyncAction { From = oFrom, To = oTo, Source = oSource, Target = oTarget != null ? oTarget.Path : oSource.Path });
        }

        /// <summary>
        /// The file is gone from oFrom, so oTo's copy of it goes.
        /// </summary>
        private static void PlanDelete(List<SyncAction> aActions, Location oFrom, Location oTo, FileEntry oTarget)
        {
            if (!oTo.AllowDeleteFrom) return;
            // PlanDelete is reached only when oFrom's library lists the path, so Source is never
            // null here.
            aActions.Add(new SyncAction { From = oFrom, To = oTo, Source = Find(oFrom.Lib, oTarget.Path), Target = oTarget.Path, IsDelete = true });
        }

        /// <summary>
        /// Creates in oTo the folders of oFrom that are not in oFromLib and not in oTo, so empty
        /// folders reach the other side too; a folder that a planned copy or folder creates
        /// anyway is left out.
        /// </summary>
        private static void PlanFolders(List<SyncAction> aActions, Location oFrom, Location oTo, HashSet<string> oFromLib)
        {
            // oCreated collects the parents of every copy or folder action into oTo, since those
            // are created anyway. In Synchronize the second call also sees the first call's
            // actions, which is why they are filtered by To.
            if (!oTo.AllowCopyTo) return;
            HashSet<string> oCreated = NewFolderSet();
            foreach (SyncAction oAction in aActions)
            {
                if (oAction.To == oTo && !oAction.IsDelete) AddParents(oCreated, oAction.Target);
            }
            // Longest first after Reverse: a child is always longer than its parent, so creating
            // "A\B\C" marks "A\B" and "A" as created and they are skipped.
            List<string> aDirs = Sorted(oFrom.PhysDirs);
            aDirs.Reverse();
            foreach (string sDir in aDirs)
            {
                if (oFromLib.Contains(sDir) || oTo.PhysDirs.Contains(sDir) || oCreated.Contains(sDir)) continue;
                aActions.Add(new SyncAction { From = oFrom, To = oTo, Target = sDir, IsFolder = true });
                AddParents(oCreated, sDir);
            }
        }

        private static void AddParents(HashSet<string> oFolders, string sRel)
        {
            // Adds every ancestor but not the path itself; "A\B\c.txt" adds "A\B" and then "A".
            for (string sDir = Path.GetDirectoryName(sRel); !string.IsNullOrEmpty(sDir); sDir = Path.GetDirectoryName(sDir))
            {
                oFolders.Add(sDir);
            }
        }

        private bool CarryOut(List<SyncAction> aActions)
        {
            // The dialog appears only when there is something to do and ShowUI is set.
            if (aActions.Count > 0 && ShowUI && !ConfirmActions(aActions))
            {
                Status(-1, 0, "Synchronization cancelled.");
                return false;
            }
            for (int i = 0; i < aActions.Count; i++)
            {
                // Checked before each action, so a cancel leaves every earlier action done and
                // returns false.
                if (IsCancelled())
                {
                    Status(-1, 0, "Synchronization cancelled.");
                    return false;
                }
                SyncAction oAction = aActions[i];
                // CurrentPos is zero-based: the last action reports Count - 1 of Count.
                Status(i, aActions.Count, oAction.ToString());
                string sTarget = Path.Combine(oAction.To.Root, oAction.Target);
                try
                {
                    if (oAction.IsFolder)
                    {
                        Directory.CreateDirectory(sTarget);
                    }
                    else if (oAction.IsDelete)
                    {
                        File.Delete(sTarget);
                        OnFileDeleted(sTarget);
                    }
                    else
                    {
                        Copy(oAction, sTarget);
                    }
                }
                catch (Exception ex)
                {
                    // A failed copy or delete is recorded on the From side so SaveLibs sets it up
                    // to be tried again; a failed folder creation is not recorded. The loop goes
                    // on after a failure, and the method still returns true.
                    if (!oAction.IsFolder) oAction.From.Retry[oAction.Source.Path] = oAction.IsDelete ? oAction.Source : null;
                    OnFileError(sTarget, ex);
                }
            }
            Status(-1, 0, "Synchronization done.");
            return true;
        }

        private void Copy(SyncAction oAction, string sTarget)
        {
            string sSource = Path.Combine(oAction.From.Root, oAction.Source.Path);
            // Checked before copying, to choose between FileModified and FileAdded.
            bool bExists = File.Exists(sTarget);
            Stopwatch oWatch = Stopwatch.StartNew();
            Directory.CreateDirectory(Path.GetDirectoryName(sTarget));
            File.Copy(sSource, sTarget, true);
            // Gives the target the source's last-write time, so Same sees the two files as equal
            // at the next sync.
            File.SetLastWriteTimeUtc(sTarget, File.GetLastWriteTimeUtc(sSource));
            oAction.To.CopyTicks += oWatch.Elapsed.Ticks;
            // Counts the size that was planned, not a fresh reading of the file; the timed span
            // also includes creating the folder.
            oAction.To.BytesCopied += oAction.Source.Size;
            foreach (__CSyncEngine oSink in m_oConnectionPoint.Sinks)
            {
                if (bExists) oSink.FileModified(ref sTarget);
                else oSink.FileAdded(ref sTarget);
            }
        }

        private static double KBPS(long lBytes, long lTicks)
        {
            // Kilobytes per second; for example, 2,097,152 bytes over 20,000,000 ticks (two
            // seconds) gives 1024. Zero bytes or zero time gives 0.
            return lBytes == 0 || lTicks == 0 ? 0 : lBytes / 1024.0 / TimeSpan.FromTicks(lTicks).TotalSeconds;
        }

        /// <summary>
        /// Lists the planned actions; True when the user chooses to go on.
        /// </summary>
        private static bool ConfirmActions(List<SyncAction> aActions)
        {
            using (Form frm = new Form())
            {
                ListBox lst = new ListBox { Dock = DockStyle.Fill, HorizontalScrollbar = true, IntegralHeight = false };
                FlowLayoutPanel pnl = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
                Button cmdOK = new Button { Text = "Synchronize", DialogResult = DialogResult.OK, Width = 96 };
                Button cmdCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Width = 96 };
                foreach (SyncAction oAction in aActions) lst.Items.Add(oAction.ToString());
                // In a right-to-left flow the first control added sits at the far right, so Cancel
                // ends up to the right of Synchronize.
                pnl.Controls.Add(cmdCancel);
                pnl.Controls.Add(cmdOK);
                frm.Controls.Add(lst);
                frm.Controls.Add(pnl);
                frm.Text = "Confirm synchronization (" + aActions.Count + " actions)";
                frm.ClientSize = new System.Drawing.Size(560, 360);
                frm.StartPosition = FormStartPosition.CenterScreen;
                frm.AcceptButton = cmdOK;
                frm.CancelButton = cmdCancel;
                return frm.ShowDialog() == DialogResult.OK;
            }
        }
    }
}
