using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Setup.MigrationTool.Common
{
    /// <summary>
    /// Utility functions for the setup action plugin
    /// </summary>
    public class Utils
    {
        internal static HashSet<String> CreateFromSeparatedString(String input, Func<String, String> func, Char separator = ',')
        {
            HashSet<String> result = new HashSet<String>();
            // Null, empty or whitespace input gives an empty set, never null.
            if (String.IsNullOrWhiteSpace(input))
            {
                return result;
            }
            String[] array = input.Split(new Char[] { separator });
            // Items are not trimmed, so "A, B" yields "A" and " B"; "A,,B" adds an empty entry.
            // The set drops duplicates after the transform, e.g. "a,A" with ToUpper gives one "A".
            foreach (String item1 in from s in array where !result.Contains(s) select s)
            {
                result.Add(func(item1));
            }
            return result;
        }

        /// <summary>
        /// Get the SQL role for this installation
        /// </summary>
        /// <param name="action">The action that is requesting the SQL Role</param>
        /// <param name="loader">The action loader containing the MSI installation directory</param>
        /// <param name="root">The instance name root</param>
        /// <returns>The SQL Role</returns>
        /// <remarks>
        ///     The SQL role is configured with one of the following values:<br/>
        ///     * A single string that indicates one of the roles:<br/>
        ///     <br/><code>LOCAL -> Client only</code><br/><br/>
        ///     * Server roles:<br/>
        ///     <br/><code>SQLSERVER -> Server only</code><br/>
        ///     This is the compatible existen definition for the roles<br/>
        ///     <br/>
        ///     * <code>The parameter 'SqlRole' has precedence over the registry value.</code><br/><br/>
        ///     * When both client and server roles must be defined:<br/>
        ///     <br/><code>The 'SqlRoles' parameter format must define a pipe '|' to separate the client (comma separated) list from the server(comma separated) list.</code><br/>
        ///     The event requestor can define one pipe separated value or both comma separated list of values to map.<br/>
        ///     As example:
        ///     <br/><code>CLIENT,SQLCLIENT,SQLSERVER|SQLSERVER</code>
        /// <para>
        ///     Used in:
        /// </para>
        /// <is-used-in>
        /// <p>SQL Custom Action</p>
        /// </is-used-in>
        /// </remarks>
        /// <exception cref="NullReferenceException">When one mandatory value is not found</exception>
        public static SqlRole GetInstallationSqlRole(FXmlAction action, FMigrationLoader loader, String root)
        {
            if (null == action)
            {
                throw new ArgumentNullException(nameof(action));
            }
            if (null == loader)
            {
                throw new ArgumentNullException(nameof(loader));
            }
            if (null == root)
            {
                throw new ArgumentNullException(nameof(root));
            }
            String sqlRole = action.GetParameterString("SqlRole", false, null);
            // Only a missing parameter falls back to the registry value, whose default is "Local".
            if (null == sqlRole)
            {
                sqlRole = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), root, "SqlRole", "Local");
            }

            String actualSqlRole = sqlRole;
            // A parameter present but empty or whitespace throws here instead of reaching the
            // registry.
            if (String.IsNullOrWhiteSpace(actualSqlRole))
            {
                throw new NullReferenceException("The 'SqlRole' registry setting could not be obtained.");
            }

            // Both the role and the list entries are uppercased, so matching ignores case.
            actualSqlRole = actualSqlRole.ToUpper();

            HashSet<String> client = new HashSet<string>(new String[] { "LOCAL" });
            HashSet<String> server = new HashSet<string>(new String[] { "SQLSERVER" });

            String roles = action.GetParameterString("SqlRoles", false, null);
            if (!String.IsNullOrWhiteSpace(roles))
            {
                String[] values = roles.Split(new Char[] { '|' });
                // Exactly one pipe is required: "CLIENT,SQLCLIENT|SQLSERVER" gives client {CLIENT,
                // SQLCLIENT} and server {SQLSERVER}, while "A|B|C" or "A" throws. An empty side
                // yields an empty list.
                if (values.Length != 2)
                {
                    throw new NullReferenceException("The 'SqlRoles' parameter format must define a pipe '|' to separate the client (comma separated) list from the server (comma separated) list.");
                }
                // Custom lists replace the LOCAL and SQLSERVER defaults rather than adding to
                // them.
                client = CreateFromSeparatedString(values[0], (s) => s.ToUpper(), ',');
                server = CreateFromSeparatedString(values[1], (s) => s.ToUpper(), ',');
            }

            // Client is checked first, so a role listed in both lists resolves to Client.
            if (client.Contains(actualSqlRole))
            {
                return SqlRole.Client;
            }
            if (server.Contains(actualSqlRole))
            {
                return SqlRole.Server;
            }

            // A role in neither list throws instead of returning SqlRole.None.
            throw new NotSupportedException($"Unsupported sql role '{actualSqlRole}' configuration. Server list = '{(String.Join(",", server.ToArray()))}', Client list={(String.Join(",", client.ToArray()))}.");
        }
    }
}
