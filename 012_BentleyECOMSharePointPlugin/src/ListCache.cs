/*
 * Keeps, per repository connection, the list collection XML fetched from the SharePoint Lists web
 * service, and fetches it again once the stored copy is ten seconds old. GetInstance checks that
 * the connection is available, creates and attaches one cache to the connection on first use, then
 * returns the attached one. Get serves the stored node or refetches it and resets the load time.
 */
using System;
using System.Xml;

using Bentley.Collections;
using Bentley.SharePoint.WebServices;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;

namespace Bentley.ECOM.SharePointPlugin
{
    class ListCache : NamedValueAccessor<ListCache, ListCache>
    {
        private RepositoryConnection m_connection;
        private DateTime m_loadTime;
        private XmlNode m_listCollection;
        private TimeSpan m_expirationSpan = new TimeSpan(0, 0, 10);

        private ListCache(RepositoryConnection connection)
        {
            m_connection = connection;
            // The load time is set here, but m_listCollection is still null, so the first Get
            // always fetches.
            m_loadTime = System.DateTime.Now;
        }

        public static ListCache GetInstance(RepositoryConnection connection)
        {
            if (connection == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("connection"));
            }
            SharePointRepositoryProvider sp = new SharePointRepositoryProvider();
            if (sp.GetState(connection, null) != ConnectionState.Available)
            {
                throw ThrowingPolicy.Apply(new ClosedRepositoryException(connection.Session, connection.RepositoryIdentifier));
            }
            if (!IsContainedIn(connection.ExtendedData))
            {
                ListCache cache = new ListCache(connection);
                SetIn(connection, cache);
            }
            return GetFrom(connection.ExtendedData);
        }

        public XmlNode Get()
        {
            // The node is returned only while it is fresh. If it was loaded at time t, a call at
            // t+9s returns the stored node, while a call at t+10s fetches it again because the
            // comparison is strict.
            if (m_listCollection != null && m_loadTime + m_expirationSpan > System.DateTime.Now)
            {
                return m_listCollection;
            }
            global::Lists listWeb = SPList.CreateService(m_connection);
            m_listCollection = listWeb.GetListCollection();
            m_loadTime = System.DateTime.Now;
            return m_listCollection;
        }
    }
}
