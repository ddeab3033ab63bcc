/*
 * Holds a list of repository connections and a list of repository identifiers, both created empty
 * and exposed as the live lists, so callers fill and read them in place.
 */
using System.Collections.Generic;

using Bentley.Collections;
using Bentley.ECSystem.Repository;

namespace Bentley.ECOM.SharePointPlugin
{
    public class SPRepositoryContext : NamedValueAccessor<SPRepositoryContext, SPRepositoryContext>
    {
        private List<RepositoryConnection> m_connectionList;
        private List<RepositoryIdentifier> m_repositoryList;

        /// <summary>
        /// Both lists start empty rather than null, so callers can add to them or iterate them
        /// without a null check.
        /// </summary>
        public SPRepositoryContext()
        {
            m_repositoryList = new List<RepositoryIdentifier>();
            m_connectionList = new List<RepositoryConnection>();
        }

        public List<RepositoryConnection> ConnectionList
        {
            get{ return m_connectionList; }
        }

        public List<RepositoryIdentifier> RepositoryList
        {
            get{ return m_repositoryList; }
        }
    }
}
