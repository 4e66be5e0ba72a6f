using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using VBA;

namespace FlashSyncDll
{
    /// <summary>
    /// The class body is empty of code: each extern member is dispatched by the runtime to the COM
    /// object created from this class GUID.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("4F9B3786-68A1-4A2A-9F45-44233930C577")]
    [ComSourceInterfaces("FlashSyncDll.__CSyncEngine\x0000\x0000")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CSyncEngineClass : _CSyncEngine, CSyncEngine, __CSyncEngine_Event
    {
        /// <summary>
        /// InternalCall makes the runtime route the call to the COM object; member order and
        /// signatures must stay identical to the _CSyncEngine interface or calls land on the wrong
        /// slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809397)]
        public virtual extern void ResetLibs();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809398)]
        public virtual extern void LoadLibs();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809399)]
        public virtual extern void LoadPhysicalDirs([In, Out, Optional, DefaultParameterValue(false)] ref bool bCheckForLockedFiles);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809401)]
        public virtual extern void SaveLibs();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809402)]
        public virtual extern bool Synchronize();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809403)]
        public virtual extern bool SuperSynchronize();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809404)]
        public virtual extern bool FixForRenamedFolders();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809405)]
        public virtual extern bool FixForDeletedFoldersPrelim();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809406)]
        public virtual extern bool FixForDeletedFoldersCarryOut();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809415)]
        public virtual extern bool IsFirstSynch();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809416)]
        public virtual extern bool IsBadSynch();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809417)]
        public virtual extern bool WerePhysicalFilesLocked();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809418)]
        public virtual extern double GetLastAverageKBPS();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809419)]
        public virtual extern double GetAverageKBPS1();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809420)]
        public virtual extern double GetAverageKBPS2();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809421)]
        public virtual extern void GetRenamedFoldersCollection([In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir1RenamedFolders, [In, Out, MarshalAs(UnmanagedType.Interface)] ref Collection colDir2RenamedFolders);
        /// <summary>
        /// The string is returned as a BSTR and converted to a managed string by the marshaller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1610809425)]
        public virtual extern string VersionNumber();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(1610809427)]
        public virtual extern object FixForRenamedFolders_ForceMarkDelete();
    }
}
