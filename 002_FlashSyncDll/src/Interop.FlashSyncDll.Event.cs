using System.Runtime.InteropServices;

namespace FlashSyncDll
{
    /// <summary>
    /// All arguments are passed by reference to match the COM source interface signature; the event
    /// source can see changes a handler makes to them.
    /// </summary>
    public delegate void __CSyncEngine_WorkStatusEventHandler([In] ref int CurrentPos, [In] ref int MaxNumber, [In, MarshalAs(UnmanagedType.BStr)] ref string Text);

    public delegate void __CSyncEngine_FileAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileModifiedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileDeletedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileErrorEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path, [In] ref short Err, [In, MarshalAs(UnmanagedType.BStr)] ref string Descr);

    /// <summary>
    /// Receives the COM event callbacks and forwards each to its delegate; it is the object handed
    /// to the connection point.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __CSyncEngine_SinkHelper : __CSyncEngine
    {
        public __CSyncEngine_FileErrorEventHandler m_FileErrorDelegate;
        public __CSyncEngine_FileDeletedEventHandler m_FileDeletedDelegate;
        public __CSyncEngine_FileModifiedEventHandler m_FileModifiedDelegate;
        public __CSyncEngine_FileAddedEventHandler m_FileAddedDelegate;
        public __CSyncEngine_WorkStatusEventHandler m_WorkStatusDelegate;
        /// <summary>
        /// Holds the connection-point cookie from subscribing; zero means no connection has been
        /// made, and the same value is needed to disconnect.
        /// </summary>
        public int m_dwCookie;
        public void FileError(ref string Path, ref short Err, ref string Descr)
        {
            // A callback with no subscribed handler is dropped silently rather than failing back
            // into the COM component.
            if (this.m_FileErrorDelegate != null)
            {
                this.m_FileErrorDelegate.Invoke(ref Path, ref Err, ref Descr);
            }
        }
        public void FileDeleted(ref string Path)
        {
            if (this.m_FileDeletedDelegate != null)
            {
                this.m_FileDeletedDelegate.Invoke(ref Path);
            }
        }
        public void FileModified(ref string Path)
        {
            if (this.m_FileModifiedDelegate != null)
            {
                this.m_FileModifiedDelegate.Invoke(ref Path);
            }
        }
        public void FileAdded(ref string Path)
        {
            if (this.m_FileAddedDelegate != null)
            {
                this.m_FileAddedDelegate.Invoke(ref Path);
            }
        }
        public void WorkStatus(ref int CurrentPos, ref int MaxNumber, ref string Text)
        {
            if (this.m_WorkStatusDelegate != null)
            {
                this.m_WorkStatusDelegate.Invoke(ref CurrentPos, ref MaxNumber, ref Text);
            }
        }
        /// <summary>
        /// Internal so that only the event plumbing in this assembly creates sinks; everything
        /// starts unsubscribed.
        /// </summary>
        internal __CSyncEngine_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_FileErrorDelegate = null;
            this.m_FileDeletedDelegate = null;
            this.m_FileModifiedDelegate = null;
            this.m_FileAddedDelegate = null;
            this.m_WorkStatusDelegate = null;
        }
    }
}
