/*
 * Bridges a COM object's outgoing __CSyncEngine events to .NET delegates for five events:
 * FileError, FileDeleted, FileModified, FileAdded and WorkStatus. The constructor only stores the
 * object as a connection point container, and the first add call runs Init, which finds the
 * connection point and creates the list of sink helpers. Each add advises a new
 * __CSyncEngine_SinkHelper that holds one delegate and its cookie. Each remove unadvises the first
 * helper whose delegate for that event is equal, and once the list empties it releases the
 * connection point. Every add and remove locks on the instance, since they share both fields.
 */
namespace FlashSyncDll
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.InteropServices;
    
    internal sealed partial class __CSyncEngine_EventProvider : __CSyncEngine_Event, IDisposable
    {
        /// <summary>
        /// Set only by the constructor and read only by Init, which asks it for the connection
        /// point each time the provider reconnects.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one helper per successful add call, across all five events. It is null before the
        /// first add and again after the last helper is removed.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// A null value here means "not connected": the add methods test it to decide whether to
        /// run Init, and the last removal sets it back to null.
        /// </summary>
        private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Connects on the first subscription rather than in the constructor, to the connection
        /// point for the __CSyncEngine source interface.
        /// </summary>
        private void Init()
        {
            // FindConnectionPoint takes the interface ID by ref, and a property value cannot be
            // passed by ref, so the GUID is copied into a local first.
            Guid g = typeof(__CSyncEngine).GUID;
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out this.m_ConnectionPoint);
            // A new list is made on every Init, so a reconnect after the last removal starts empty
            // rather than reusing the list that was set to null.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        public void add_FileError(__CSyncEngine_FileErrorEventHandler handler)
        {
            // Locks on the instance so that the null check, Init and the list update run as one
            // step when several threads subscribe at once.
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                // Each subscription gets its own helper and its own Advise, so adding three
                // handlers opens three separate connections on the COM side.
                __CSyncEngine_SinkHelper helper = new __CSyncEngine_SinkHelper();
                // Advise runs before the helper goes into the list. If it throws, nothing is
                // stored and the list holds no helper without a cookie. Unadvise later needs this
                // cookie to detach exactly this sink.
                this.m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                // Only this event's delegate field is set. The helper's other delegate fields stay
                // null, which lets the remove methods for other events skip it.
                helper.m_FileErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        public void remove_FileError(__CSyncEngine_FileErrorEventHandler handler)
        {
            // Takes the same lock as the add methods, since removal may null out the fields that
            // they read.
            System.Threading.Monitor.Enter(this);
            try
            {
                int index = 0;
                // The count is read once, before the loop. This is safe because the loop stops at
                // the first removal, so the list never shrinks while it is still being scanned.
                int count = (this.m_aEventSinkHelpers == null) ? 0 : this.m_aEventSinkHelpers.Count;
                // No list (nothing added yet, or the last sink removed) or an empty one means there is
                // nothing to match, and the method does nothing.
                if ((0 < count))
                {
                    do
                    {
                        // Matching uses delegate Equals, and only the first match is removed. A
                        // handler added twice needs two remove calls, and each call detaches one
                        // connection.
                        __CSyncEngine_SinkHelper helper = ((__CSyncEngine_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((null != helper.m_FileErrorDelegate) 
                                    && helper.m_FileErrorDelegate.Equals(handler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // The count still holds the size before RemoveAt. For example, with
                            // count 3 one helper is removed, two stay, and the loop breaks. With
                            // count 1 the list is now empty, so the code goes on to tear down the
                            // connection.
                            if ((1 < count))
                            {
                                break;
                            }
                            // This was the last sink, so release the connection point (when it is
                            // a COM object) and clear both fields. The next add then finds a null
                            // connection point and runs Init, which reconnects and builds a new list.
                            if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                        // Helpers for other events, and helpers with a different delegate, are
                        // stepped over. If none match, the loop ends after count steps and nothing
                        // changes.
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as add_FileError, but stores the handler in the FileDeleted slot
        /// of the new helper.
        /// </summary>
        public void add_FileDeleted(__CSyncEngine_FileDeletedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                __CSyncEngine_SinkHelper helper = new __CSyncEngine_SinkHelper();
                this.m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                helper.m_FileDeletedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as remove_FileError, but matches on the FileDeleted slot, so a
        /// FileDeleted handler is never removed through a different event.
        /// </summary>
        public void remove_FileDeleted(__CSyncEngine_FileDeletedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                int index = 0;
                int count = (this.m_aEventSinkHelpers == null) ? 0 : this.m_aEventSinkHelpers.Count;
                if ((0 < count))
                {
                    do
                    {
                        __CSyncEngine_SinkHelper helper = ((__CSyncEngine_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((null != helper.m_FileDeletedDelegate) 
                                    && helper.m_FileDeletedDelegate.Equals(handler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // The count is taken before removal, so only the last remaining
                            // helper, of any event, leads to the release below.
                            if ((1 < count))
                            {
                                break;
                            }
                            if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as add_FileError for FileModified. Init runs here if this is the
        /// first subscription of any kind.
        /// </summary>
        public void add_FileModified(__CSyncEngine_FileModifiedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                __CSyncEngine_SinkHelper helper = new __CSyncEngine_SinkHelper();
                this.m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                helper.m_FileModifiedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as remove_FileError, matching on the FileModified slot.
        /// </summary>
        public void remove_FileModified(__CSyncEngine_FileModifiedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                int index = 0;
                int count = (this.m_aEventSinkHelpers == null) ? 0 : this.m_aEventSinkHelpers.Count;
                if ((0 < count))
                {
                    do
                    {
                        __CSyncEngine_SinkHelper helper = ((__CSyncEngine_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((null != helper.m_FileModifiedDelegate) 
                                    && helper.m_FileModifiedDelegate.Equals(handler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((1 < count))
                            {
                                break;
                            }
                            if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as add_FileError for FileAdded. Advise is called before the list
        /// is updated, so a failed Advise leaves the list unchanged.
        /// </summary>
        public void add_FileAdded(__CSyncEngine_FileAddedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                __CSyncEngine_SinkHelper helper = new __CSyncEngine_SinkHelper();
                this.m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                helper.m_FileAddedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as remove_FileError, matching on the FileAdded slot.
        /// </summary>
        public void remove_FileAdded(__CSyncEngine_FileAddedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                int index = 0;
                int count = (this.m_aEventSinkHelpers == null) ? 0 : this.m_aEventSinkHelpers.Count;
                if ((0 < count))
                {
                    do
                    {
                        __CSyncEngine_SinkHelper helper = ((__CSyncEngine_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((null != helper.m_FileAddedDelegate) 
                                    && helper.m_FileAddedDelegate.Equals(handler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((1 < count))
                            {
                                break;
                            }
                            // Clearing both fields here means the next add of any event runs Init
                            // again and finds a fresh connection point.
                            if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as add_FileError for WorkStatus, and shares the single connection
        /// point and list with the other four events.
        /// </summary>
        public void add_WorkStatus(__CSyncEngine_WorkStatusEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                __CSyncEngine_SinkHelper helper = new __CSyncEngine_SinkHelper();
                this.m_ConnectionPoint.Advise(helper, out helper.m_dwCookie);
                helper.m_WorkStatusDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Follows the same steps as remove_FileError, matching on the WorkStatus slot.
        /// </summary>
        public void remove_WorkStatus(__CSyncEngine_WorkStatusEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                int index = 0;
                int count = (this.m_aEventSinkHelpers == null) ? 0 : this.m_aEventSinkHelpers.Count;
                if ((0 < count))
                {
                    do
                    {
                        __CSyncEngine_SinkHelper helper = ((__CSyncEngine_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((null != helper.m_WorkStatusDelegate) 
                                    && helper.m_WorkStatusDelegate.Equals(handler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((1 < count))
                            {
                                break;
                            }
                            if (System.Runtime.InteropServices.Marshal.IsComObject(this.m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Only casts and stores the container; no connection is made until the first add. The cast
        /// throws InvalidCastException if the object is not a connection point container.
        /// </summary>
        public __CSyncEngine_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.UCOMIConnectionPointContainer)(container));
        }
        
        public void Dispose()
        {
            // MethodInfo.Invoke dispatches virtually, so any Finalize override on this instance
            // runs here. SuppressFinalize then keeps the garbage collector from running it a
            // second time.
            typeof(object).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
