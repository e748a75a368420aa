/*
 * Connects .NET event subscriptions on a COM tab control to that control's COM connection point,
 * turning each managed handler into its own COM event sink. The connection point is looked up
 * lazily: the first add on any of the four events calls Init, which asks the container for the
 * connection point of a fixed event interface ID and creates the sink list. Every add advises a
 * new sink helper and records its cookie. Every remove finds the first helper holding an equal
 * delegate for that event, unadvises it, and releases the connection point when it was the last
 * one, so the next add starts over. Dispose unadvises all remaining sinks, and every accessor
 * locks on the instance because they share the connection point and the list.
 */
namespace TABCONTROLEXLib
{
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;

    [ComVisible(false)]
    internal sealed partial class _ITabControlEvents_EventProvider : _ITabControlEvents_Event, IDisposable
    {
        #region Private Members

        /// <summary>
        /// Set by the constructor and used only by Init to locate the connection point.
        /// </summary>
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one helper per subscribed handler, in subscription order. It is null until Init
        /// runs, and null again after the last handler is removed or Dispose runs.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Null means not connected; the add accessors test it to decide whether Init must run
        /// first.
        /// </summary>
        private UCOMIConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Runs under the lock, and only while m_ConnectionPoint is null. Besides finding the
        /// connection point, it replaces the sink list with an empty one.
        /// </summary>
        private void Init()
        {
            UCOMIConnectionPoint tmpConnectionPoint = null;
            // Identifies the event interface whose connection point is requested, so it must match
            // the source interface the COM object exposes.
            Guid tmpIID = new Guid(0xa92eb18b, 0x647f, 0x4fc5, 0xa7, 0x70, 0xa6, 0xd7, 0xfd, 0x0, 0xfa, 0x7d);
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
            m_ConnectionPoint = tmpConnectionPoint;
            m_aEventSinkHelpers = new ArrayList();
        }
        #endregion

        #region _ITabControlEvents_Event Members

        public event _ITabControlEvents_OnTabContextMenuEventHandler OnTabContextMenu
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    // Each handler gets its own sink, even when the same delegate is added twice,
                    // so two adds need two removes.
                    _ITabControlEvents_SinkHelper tmpSink = new _ITabControlEvents_SinkHelper();
                    int cookie = 0;
                    // Advise returns the cookie that Unadvise needs later; it is stored on the
                    // sink before the sink is listed.
                    m_ConnectionPoint.Advise(tmpSink, out cookie);
                    tmpSink.m_dwCookie = cookie;
                    // Only this event's delegate field is set on the sink; the other fields stay
                    // null, so the sink forwards nothing else.
                    tmpSink.m_OnTabContextMenuDelegate = value;
                    m_aEventSinkHelpers.Add(tmpSink);
                }

            }
            remove
            {
                lock (this)
                {
                    int itemIndex = 0;
                    int count = m_aEventSinkHelpers.Count;
                    // count is captured before any removal, and the loop breaks at the first
                    // match, so each call removes at most one subscription.
                    for (itemIndex = 0; itemIndex < count; itemIndex++)
                    {
                        _ITabControlEvents_SinkHelper tmpSink;
                        tmpSink = (_ITabControlEvents_SinkHelper)(m_aEventSinkHelpers[itemIndex]);
                        // Matching uses delegate Equals, so a new delegate for the same method and
                        // target also matches. Sinks created by the other events have null here
                        // and are skipped.
                        if (tmpSink.m_OnTabContextMenuDelegate != null && tmpSink.m_OnTabContextMenuDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(itemIndex);
                            m_ConnectionPoint.Unadvise(tmpSink.m_dwCookie);
                            // count is the size before RemoveAt, so a count of 1 means the list is
                            // now empty. For example, with one subscriber the sink is unadvised,
                            // the connection point is released and both fields become null, so a
                            // later add calls Init again.
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same add and remove pattern as OnTabContextMenu, but stores the handler in
        /// the sink's tab-changing delegate field.
        /// </summary>
        public event _ITabControlEvents_OnTabChangingEventHandler OnTabChanging
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    _ITabControlEvents_SinkHelper tmpSink = new _ITabControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmpSink, out cookie);
                    tmpSink.m_dwCookie = cookie;
                    tmpSink.m_OnTabChangingDelegate = value;
                    m_aEventSinkHelpers.Add(tmpSink);
                }

            }
            remove
            {
                lock (this)
                {
                    int itemIndex = 0;
                    int count = m_aEventSinkHelpers.Count;
                    for (itemIndex = 0; itemIndex < count; itemIndex++)
                    {
                        _ITabControlEvents_SinkHelper tmpSink;
                        tmpSink = (_ITabControlEvents_SinkHelper)(m_aEventSinkHelpers[itemIndex]);
                        // Only sinks created through OnTabChanging carry a non-null delegate in
                        // this field.
                        if (tmpSink.m_OnTabChangingDelegate != null && tmpSink.m_OnTabChangingDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(itemIndex);
                            m_ConnectionPoint.Unadvise(tmpSink.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same pattern, using the sink's tab-close delegate field.
        /// </summary>
        public event _ITabControlEvents_OnTabCloseEventHandler OnTabClose
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    _ITabControlEvents_SinkHelper tmpSink = new _ITabControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmpSink, out cookie);
                    tmpSink.m_dwCookie = cookie;
                    tmpSink.m_OnTabCloseDelegate = value;
                    m_aEventSinkHelpers.Add(tmpSink);
                }

            }
            remove
            {
                lock (this)
                {
                    int itemIndex = 0;
                    int count = m_aEventSinkHelpers.Count;
                    for (itemIndex = 0; itemIndex < count; itemIndex++)
                    {
                        _ITabControlEvents_SinkHelper tmpSink;
                        tmpSink = (_ITabControlEvents_SinkHelper)(m_aEventSinkHelpers[itemIndex]);
                        if (tmpSink.m_OnTabCloseDelegate != null && tmpSink.m_OnTabCloseDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(itemIndex);
                            m_ConnectionPoint.Unadvise(tmpSink.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same pattern, using the sink's tab-changed delegate field.
        /// </summary>
        public event _ITabControlEvents_OnTabChangedEventHandler OnTabChanged
        {
            add
            {
                lock (this)
                {
                    if (m_ConnectionPoint == null)
                    {
                        Init();
                    }
                    _ITabControlEvents_SinkHelper tmpSink = new _ITabControlEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(tmpSink, out cookie);
                    tmpSink.m_dwCookie = cookie;
                    tmpSink.m_OnTabChangedDelegate = value;
                    m_aEventSinkHelpers.Add(tmpSink);
                }

            }
            remove
            {
                lock (this)
                {
                    int itemIndex = 0;
                    int count = m_aEventSinkHelpers.Count;
                    for (itemIndex = 0; itemIndex < count; itemIndex++)
                    {
                        _ITabControlEvents_SinkHelper tmpSink;
                        tmpSink = (_ITabControlEvents_SinkHelper)(m_aEventSinkHelpers[itemIndex]);
                        if (tmpSink.m_OnTabChangedDelegate != null && tmpSink.m_OnTabChangedDelegate.Equals(value))
                        {
                            m_aEventSinkHelpers.RemoveAt(itemIndex);
                            m_ConnectionPoint.Unadvise(tmpSink.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }
        #endregion

        //Constructor
        public _ITabControlEvents_EventProvider(object container)
        {
            // The cast throws InvalidCastException if container does not implement the connection
            // point container interface. No connection is made here; that waits for the first
            // handler.
            m_ConnectionPointContainer = (UCOMIConnectionPointContainer)container;
        }

        public void Dispose()
        {
            lock (this)
            {
                // Nothing needs releasing if no handler was ever added or the last one was already
                // removed.
                if (m_ConnectionPoint != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int itemIndex = 0; itemIndex < count; itemIndex++)
                    {
                        _ITabControlEvents_SinkHelper tmpSink = (_ITabControlEvents_SinkHelper)(m_aEventSinkHelpers[itemIndex]);
                        // Every remaining cookie is unadvised so the COM object stops calling
                        // sinks that are about to be dropped.
                        m_ConnectionPoint.Unadvise(tmpSink.m_dwCookie);
                    }
                    // Releases the wrapper reference obtained in Init, but only after all cookies
                    // are unadvised, since Unadvise is called through it.
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            System.GC.SuppressFinalize(this);
        }
    }
}
