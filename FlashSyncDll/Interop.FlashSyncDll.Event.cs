/*
 * Turns the engine's COM events into .NET delegate calls. __CSyncEngine is the dispatch source
 * interface with ids 1 to 5, and __CSyncEngine_Event exposes the same five as .NET events. The
 * provider forwards each subscribe and unsubscribe to its add_ and remove_ methods. The sink
 * helper implements __CSyncEngine, keeps one delegate field per event and invokes it when the
 * engine calls that method. CSyncEngineConnectionPoint stores the advised sinks under increasing
 * integer cookies and hands out a snapshot array for raising events.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace FlashSyncDll
{
    /// <summary>
    /// The source interface of the engine's events; the sink helpers implement it.
    /// </summary>
    [Guid("AF64263C-7D4C-47BF-AD25-20CFA01B375E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __CSyncEngine
    {
        /// <summary>
        /// Calls through IDispatch arrive by these ids, so each id must stay matched to its method.
        /// [In] on a ref parameter marshals its value into the call only.
        /// </summary>
        [DispId(1)]
        void FileError([In, MarshalAs(UnmanagedType.BStr)] ref string Path, [In] ref short Err, [In, MarshalAs(UnmanagedType.BStr)] ref string Descr);
        [DispId(2)]
        void FileDeleted([In, MarshalAs(UnmanagedType.BStr)] ref string Path);
        [DispId(3)]
        void FileModified([In, MarshalAs(UnmanagedType.BStr)] ref string Path);
        [DispId(4)]
        void FileAdded([In, MarshalAs(UnmanagedType.BStr)] ref string Path);
        [DispId(5)]
        void WorkStatus([In] ref int CurrentPos, [In] ref int MaxNumber, [In, MarshalAs(UnmanagedType.BStr)] ref string Text);
    }

    /// <summary>
    /// Binds this event interface to the source interface and to the provider type that implements
    /// its event accessors.
    /// </summary>
    [ComEventInterface(typeof(__CSyncEngine), typeof(__CSyncEngine_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface __CSyncEngine_Event
    {
        event __CSyncEngine_FileErrorEventHandler FileError;
        event __CSyncEngine_FileDeletedEventHandler FileDeleted;
        event __CSyncEngine_FileModifiedEventHandler FileModified;
        event __CSyncEngine_FileAddedEventHandler FileAdded;
        event __CSyncEngine_WorkStatusEventHandler WorkStatus;
    }

    internal sealed partial class __CSyncEngine_EventProvider
    {
        /// <summary>
        /// Explicit implementation, so these events are reachable only through __CSyncEngine_Event.
        /// Each accessor passes the handler on unchanged.
        /// </summary>
        event __CSyncEngine_FileErrorEventHandler __CSyncEngine_Event.FileError
        {
            add { add_FileError(value); }
            remove { remove_FileError(value); }
        }
        event __CSyncEngine_FileDeletedEventHandler __CSyncEngine_Event.FileDeleted
        {
            add { add_FileDeleted(value); }
            remove { remove_FileDeleted(value); }
        }
        event __CSyncEngine_FileModifiedEventHandler __CSyncEngine_Event.FileModified
        {
            add { add_FileModified(value); }
            remove { remove_FileModified(value); }
        }
        event __CSyncEngine_FileAddedEventHandler __CSyncEngine_Event.FileAdded
        {
            add { add_FileAdded(value); }
            remove { remove_FileAdded(value); }
        }
        event __CSyncEngine_WorkStatusEventHandler __CSyncEngine_Event.WorkStatus
        {
            add { add_WorkStatus(value); }
            remove { remove_WorkStatus(value); }
        }
    }

    /// <summary>
    /// The engine's one connection point, for __CSyncEngine: it keeps the advised sinks by cookie.
    /// </summary>
    internal sealed class CSyncEngineConnectionPoint : UCOMIConnectionPoint
    {
        private readonly UCOMIConnectionPointContainer m_oContainer;
        /// <summary>
        /// The sink is cast to __CSyncEngine once, in Advise, so every stored value already has the
        /// event methods.
        /// </summary>
        private readonly Dictionary<int, __CSyncEngine> m_oSinks = new Dictionary<int, __CSyncEngine>();
        /// <summary>
        /// Starts at 0 and Advise pre-increments it, so the first cookie issued is 1.
        /// </summary>
        private int m_iLastCookie;

        internal CSyncEngineConnectionPoint(UCOMIConnectionPointContainer container)
        {
            m_oContainer = container;
        }

        /// <summary>
        /// A copy, so that a handler may advise or unadvise while an event is raised.
        /// </summary>
        internal __CSyncEngine[] Sinks
        {
            // Iterating this array instead of the dictionary avoids the error a collection change
            // during enumeration would raise.
            get { return new List<__CSyncEngine>(m_oSinks.Values).ToArray(); }
        }

        public void GetConnectionInterface(out Guid pIID)
        {
            // Gives the Guid attribute value declared on __CSyncEngine.
            pIID = typeof(__CSyncEngine).GUID;
        }

        public void GetConnectionPointContainer(out UCOMIConnectionPointContainer ppCPC)
        {
            ppCPC = m_oContainer;
        }

        /// <summary>
        /// Example: two Advise calls return 1 and 2. After Unadvise(1), the next call returns 3, so
        /// cookies are not reused while the counter grows. If the cast fails, the counter has
        /// already advanced but nothing is stored.
        /// </summary>
        public void Advise(object pUnkSink, out int pdwCookie)
        {
            pdwCookie = ++m_iLastCookie;
            m_oSinks.Add(pdwCookie, (__CSyncEngine)pUnkSink);
        }

        public void Unadvise(int dwCookie)
        {
            // An unknown or already removed cookie makes Remove return false, and no error is
            // raised.
            m_oSinks.Remove(dwCookie);
        }

        public void EnumConnections(out UCOMIEnumConnections ppEnum)
        {
            throw new NotImplementedException();
        }
    }

    /// <summary>
    /// These delegates copy the source methods' signatures, so the sink helper can pass each
    /// argument straight through by ref.
    /// </summary>
    public delegate void __CSyncEngine_WorkStatusEventHandler([In] ref int CurrentPos, [In] ref int MaxNumber, [In, MarshalAs(UnmanagedType.BStr)] ref string Text);

    public delegate void __CSyncEngine_FileAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileModifiedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileDeletedEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path);

    public delegate void __CSyncEngine_FileErrorEventHandler([In, MarshalAs(UnmanagedType.BStr)] ref string Path, [In] ref short Err, [In, MarshalAs(UnmanagedType.BStr)] ref string Descr);

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __CSyncEngine_SinkHelper : __CSyncEngine
    {
        /// <summary>
        /// Each delegate field is null until a handler is assigned, and then its event is ignored.
        /// </summary>
        public __CSyncEngine_FileErrorEventHandler m_FileErrorDelegate;
        public __CSyncEngine_FileDeletedEventHandler m_FileDeletedDelegate;
        public __CSyncEngine_FileModifiedEventHandler m_FileModifiedDelegate;
        public __CSyncEngine_FileAddedEventHandler m_FileAddedDelegate;
        public __CSyncEngine_WorkStatusEventHandler m_WorkStatusDelegate;
        /// <summary>
        /// Starts at 0, which the connection point does not issue as a cookie before its counter
        /// wraps.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// With no handler set, the call returns without doing anything. Otherwise the arguments go
        /// by ref, so a handler's changes reach the caller's variables.
        /// </summary>
        public void FileError(ref string Path, ref short Err, ref string Descr)
        {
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
        /// <summary>
        /// CurrentPos and MaxNumber are forwarded as given, with no check that one lies within the
        /// other.
        /// </summary>
        public void WorkStatus(ref int CurrentPos, ref int MaxNumber, ref string Text)
        {
            if (this.m_WorkStatusDelegate != null)
            {
                this.m_WorkStatusDelegate.Invoke(ref CurrentPos, ref MaxNumber, ref Text);
            }
        }
        /// <summary>
        /// Only code in this assembly can create a helper. The null and 0 assignments match the
        /// field defaults.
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
