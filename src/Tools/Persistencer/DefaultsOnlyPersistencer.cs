/*
 * Stores nothing: it returns null when loading any value, throws away saves, and only keeps the
 * persistence URI in a backing field.
 */
using System;
using ralf.core.entity;
using System.Data.Sql;
using System.Data.SqlClient;
using ralf.core.error;
using System.Security;
using Microsoft.Win32;
using VALSALOR.core.entity;
using VALSALOR.Data;
using NLog;

namespace VALSALOR.Tools.Persistencer
{
    /// <summary>
    /// Default persitencer with no save utility; only ever gives back its defaults 
    /// when loading.
    /// </summary>
    public class DefaultsOnlyPersistencer<t> : Persistencer<t>
    {
        public DefaultsOnlyPersistencer()
            :base()
        {
        }

        /// <summary>
        /// The URI is only kept so callers can read it back; neither LoadValue nor SaveValue uses
        /// it.
        /// </summary>
        public override System.Uri PersistenceURI
        {
            get { return _persistenceURI; }
            set { _persistenceURI = value; }
        }

        /// <summary>
        /// Returns null for every valueName, so no stored bytes are ever produced.
        /// </summary>
        public override byte[] LoadValue(string valueName)
        {
            return null;
        }

        /// <summary>
        /// Ignores both arguments; nothing is written, so a later LoadValue still returns null.
        /// </summary>
        public override void SaveValue(string valueName, byte[] value)
        {
            return;
        }
    }
}
