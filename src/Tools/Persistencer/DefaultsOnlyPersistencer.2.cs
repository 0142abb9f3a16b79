/*
 * Implements Persistencer<t> with no storage: SaveValue discards its bytes, and LoadValue returns
 * null for every name, even one saved earlier. Only the URI is kept.
 */
using System;

namespace VALSALOR.Tools.Persistencer
{
    public class DefaultsOnlyPersistencer<t> : Persistencer<t>
    {
        public DefaultsOnlyPersistencer()
        {
        }

        public override byte[] LoadValue(string valueName)
        {
            return null;
        }

        public override Uri PersistenceURI
        {
            get { return _persistenceURI; }
            set { _persistenceURI = value; }
        }

        public override void SaveValue(string valueName, byte[] value)
        {
        }
    }
}
