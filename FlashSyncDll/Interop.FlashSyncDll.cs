/*
 * Declares the engine's IUnknown-based interface _CSyncEngine and the coclass interface
 * CSyncEngine, which adds the events. Callers set the paths, copy and delete permissions and
 * exclusion strings through properties. They then call the load and synchronize methods, which
 * report success as bool.
 */
using System.Runtime.InteropServices;
using VBA;

namespace FlashSyncDll
{
    [Guid("59BEF098-9919-4F13-9D11-0937C234ECED")]
    [ComConversionLoss]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _CSyncEngine
    {
        /// <summary>
        /// With an IUnknown interface, calls bind by vtable slot, which is declaration order, not
        /// these ids. Moving or inserting a member shifts every later slot.
        /// </summary>
        [DispId(1610809397)]
        void ResetLibs();
        [DispId(1610809398)]
        void LoadLibs();
        /// <summary>
        /// Omitted, it is passed as false. [In, Out] lets the engine write a value back.
        /// </summary>
        [DispId(1610809399)]
        void LoadPhysicalDirs([In, Out, Optional, DefaultParameterValue(false)] ref bool bCheckForLockedFiles);
        [DispId(1610809401)]
        void SaveLibs();
        [DispId(1610809402)]
        bool Synchronize();
        [DispId(1610809403)]
        bool SuperSynchronize();
        [DispId(1610809404)]
        bool FixForRenamedFolders();
        [DispId(1610809405)]
        bool FixForDeletedFoldersPrelim();
        [DispId(1610809406)]
        bool FixForDeletedFoldersCarryOut();
        [DispId(1610809415)]
        bool IsFirstSynch();
        [DispId(1610809416)]
        bool IsBadSynch();
        [DispId(1610809417)]
        bool WerePhysicalFilesLocked();
        [DispId(1610809418)]
        double GetLastAverageKBPS();
        [DispId(1610809419)]
        double GetAverageKBPS1();
        [DispId(1610809420)]
        double GetAverageKBPS2();
        /// <summary>
        /// The two collections are in/out, so the engine may fill or replace the caller's
        /// references.
        /// </summary>
        [DispId(1610809421)]
        void GetRenamedFoldersCollection([In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir1RenamedFolders, [In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir2RenamedFolders);
        [DispId(1610809425)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string VersionNumber();
        /// <summary>
        /// The VARIANT result surfaces as object, and callers must check its runtime type.
        /// </summary>
        [DispId(1610809427)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object FixForRenamedFolders_ForceMarkDelete();
        /// <summary>
        /// Each property takes vtable slots after the methods, in the order its accessors are
        /// written.
        /// </summary>
        string LibName { get; set; }
        FlashCan.CUserCancel UserCancel { get; set; }
        string Path1 { get; set; }
        string Path2 { get; set; }
        bool AllowCopyToDir1 { get; set; }
        bool AllowCopyToDir2 { get; set; }
        bool AllowDeleteFromDir1 { get; set; }
        bool AllowDeleteFromDir2 { get; set; }
        bool ShowUI { get; set; }
        string FolderExclusions { get; set; }
        string ExtExclusions { get; set; }
    }

    /// <summary>
    /// The type callers create: New on it makes a CSyncEngineClass, and its events come from
    /// __CSyncEngine_Event.
    /// </summary>
    [ComImport]
    [Guid("59BEF098-9919-4F13-9D11-0937C234ECED")]
    [CoClass(typeof(CSyncEngineClass))]
    public interface CSyncEngine : _CSyncEngine, __CSyncEngine_Event
    {
    }
}
