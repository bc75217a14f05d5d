namespace NRControlViewerLib
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Threading;

    internal sealed partial class _IRViewerEvents_EventProvider : _IRViewerEvents_Event, IDisposable
    {
        /// <summary>
        /// Set only by the constructor and kept for the object's lifetime. Init looks up the
        /// connection point through it again after a release.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Null before the first subscription and again after the last one is removed. It is
        /// non-null exactly when m_aEventSinkHelpers is non-null.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Holds one _IRViewerEvents_SinkHelper per successful Advise call, each with its own
        /// cookie and a single delegate set.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// The cast throws InvalidCastException if the container does not implement
        /// IConnectionPointContainer. Nothing is looked up here; the connection point is found only
        /// on the first subscription.
        /// </summary>
        public _IRViewerEvents_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }

        /// <summary>
        /// Called with the lock held and only while m_ConnectionPoint is null. Both fields are set
        /// here, which keeps them null or non-null together.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmp;
            // The interface identifier that the outgoing interface is looked up by. It must match
            // the identifier under which the control exposes the connection point.
            Guid tmp2 = new Guid("35FE9E3A-FC38-46E9-8DD7-CB62EE78C155");
            // A failing HRESULT surfaces as an exception. In that case both fields stay null and
            // the next add call retries the lookup.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmp2, out tmp);
            this.m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)tmp;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Every add call advises a separate sink. Adding the same handler twice gives two sinks
        /// and two callbacks per event, and each one needs its own remove call.
        /// </summary>
        public void add_OnConnected(_IRViewerEvents_OnConnectedEventHandler handler)
        {
            // Locks on the provider instance, so all add and remove calls for every event are
            // serialized. Outside code that locks on this provider competes for the same lock.
            Monitor.Enter(this);
            try
            {
                // Lazy setup. This is also the path that reconnects after the last handler was
                // removed and the connection point was released.
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                // Advise runs before the helper is stored. If it throws, nothing is added and
                // there is no cookie to undo.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                // The cookie is the only way to undo this subscription, so remove relies on it
                // being stored on the helper.
                helper.m_dwCookie = cookie;
                // The delegate is set only after Advise returns, so the helper carries no handler
                // while Advise is running.
                helper.m_OnConnectedDelegate = handler;
                // The list order is the order of subscription, and remove takes the first matching
                // entry.
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same subscribe sequence as add_OnConnected. Only the delegate field that gets set
        /// differs.
        /// </summary>
        public void add_OnPassthroughRouteFailed(_IRViewerEvents_OnPassthroughRouteFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnPassthroughRouteFailedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnQueryHostFailed(_IRViewerEvents_OnQueryHostFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnQueryHostFailedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnRefreshRegion(_IRViewerEvents_OnRefreshRegionEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnRefreshRegionDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnResolutionChange(_IRViewerEvents_OnResolutionChangeEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnResolutionChangeDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnTransferFile(_IRViewerEvents_OnTransferFileEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnTransferFileDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnTransferFileFailed(_IRViewerEvents_OnTransferFileFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnTransferFileFailedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Undoes one earlier add_OnConnected call. A handler that was never added, or a null
        /// handler, matches no entry and the call does nothing.
        /// </summary>
        public void remove_OnConnected(_IRViewerEvents_OnConnectedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                // A null list means no connection point is held, so there is nothing to unadvise.
                if (this.m_aEventSinkHelpers != null)
                {
                    // The count is taken before removal. A value of 1 therefore means the list
                    // becomes empty after this removal.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        // Delegate equality compares the target and method, so a new delegate
                        // built from the same method and instance matches. Entries advised for
                        // other events have this field null and are skipped.
                        if ((helper.m_OnConnectedDelegate != null) && helper.m_OnConnectedDelegate.Equals(handler))
                        {
                            // The loop returns right after this removal, so the index shift that
                            // RemoveAt causes never affects the iteration.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // The entry is already gone from the list at this point. If Unadvise
                            // throws, the helper stays dropped and the connection point is kept
                            // even when this was the last entry.
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Example: with two handlers added, the first removal sees count 2 and
                            // keeps the connection point. The second removal sees count 1 and
                            // releases it, and a later add calls Init again.
                            if (count == 1)
                            {
                                // Drops this object's reference on the connection point's runtime
                                // callable wrapper. Only the container reference is kept while no
                                // handlers are present.
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                // Clearing both fields restores the state Init expects, with
                                // neither field set.
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same removal sequence as remove_OnConnected, matching on the route-failed delegate
        /// field.
        /// </summary>
        public void remove_OnPassthroughRouteFailed(_IRViewerEvents_OnPassthroughRouteFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnPassthroughRouteFailedDelegate != null) && helper.m_OnPassthroughRouteFailedDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnQueryHostFailed(_IRViewerEvents_OnQueryHostFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnQueryHostFailedDelegate != null) && helper.m_OnQueryHostFailedDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnRefreshRegion(_IRViewerEvents_OnRefreshRegionEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnRefreshRegionDelegate != null) && helper.m_OnRefreshRegionDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnResolutionChange(_IRViewerEvents_OnResolutionChangeEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnResolutionChangeDelegate != null) && helper.m_OnResolutionChangeDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnTransferFile(_IRViewerEvents_OnTransferFileEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnTransferFileDelegate != null) && helper.m_OnTransferFileDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnTransferFileFailed(_IRViewerEvents_OnTransferFileFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnTransferFileFailedDelegate != null) && helper.m_OnTransferFileFailedDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same subscribe sequence as add_OnConnected, which also means a separate sink and cookie
        /// for each handler.
        /// </summary>
        public void add_OnConnectViaServerFailed(_IRViewerEvents_OnConnectViaServerFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnConnectViaServerFailedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnReceiveData(_IRViewerEvents_OnReceiveDataEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnReceiveDataDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnReceiveRawData(_IRViewerEvents_OnReceiveRawDataEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnReceiveRawDataDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void add_OnBreak(_IRViewerEvents_OnBreakEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                _IRViewerEvents_SinkHelper helper = new _IRViewerEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnBreakDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnBreak(_IRViewerEvents_OnBreakEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnBreakDelegate != null) && helper.m_OnBreakDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same removal sequence as remove_OnConnected. Removing the last handler of any event type
        /// releases the shared connection point.
        /// </summary>
        public void remove_OnConnectViaServerFailed(_IRViewerEvents_OnConnectViaServerFailedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnConnectViaServerFailedDelegate != null) && helper.m_OnConnectViaServerFailedDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnReceiveData(_IRViewerEvents_OnReceiveDataEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnReceiveDataDelegate != null) && helper.m_OnReceiveDataDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void remove_OnReceiveRawData(_IRViewerEvents_OnReceiveRawDataEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        _IRViewerEvents_SinkHelper helper = (_IRViewerEvents_SinkHelper)this.m_aEventSinkHelpers[i];
                        if ((helper.m_OnReceiveRawDataDelegate != null) && helper.m_OnReceiveRawDataDelegate.Equals(handler))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            return;
                        }
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }
}
