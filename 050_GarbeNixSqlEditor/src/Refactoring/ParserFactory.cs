/*
 * Returns a ScriptDom T-SQL parser that matches a server version, falling back to older parser
 * versions when a newer parser type cannot be loaded. The static constructor hooks
 * AssemblyResolve, so a request for ScriptDom 14.0 can be served by version 13, 12 or 11 if one of
 * them loads. Calling Initialize, or any other member, runs that constructor first.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;

using Garvibex.SchemaEngine.Enumerations;

using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace GarbeNix.SqlEditor.Refactoring
{
    public static class ParserFactory
    {
        static ParserFactory()
        {
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomainOnAssemblyResolve;
        }

        ///<summary>
        /// This method does nothing but allow us to trigger the static constructor for resolving objects
        /// not explicitly referenced elsewhere in the code.
        ///</summary>
        public static void Initialize()
        {
        }

        /// <summary>
        /// Each parser is built in its own small method, so a missing parser type raises
        /// TypeLoadException only when that loader is invoked. The false argument is ScriptDom's
        /// initial QUOTED_IDENTIFIER setting.
        /// </summary>
        private static TSqlParser Load80Parser()
        {
            return new TSql80Parser(false);
        }

        private static TSqlParser Load90Parser()
        {
            return new TSql90Parser(false);
        }

        private static TSqlParser Load100Parser()
        {
            return new TSql100Parser(false);
        }

        private static TSqlParser Load110Parser()
        {
            return new TSql110Parser(false);
        }

        private static TSqlParser Load120Parser()
        {
            return new TSql120Parser(false);
        }

        private static TSqlParser Load130Parser()
        {
            return new TSql130Parser(false);
        }
        private static TSqlParser Load140Parser()
        {
            return new TSql140Parser(false);
        }

        /// <summary>
        /// Loaders are tried in the order given. Only TypeLoadException moves on to the next one;
        /// any other exception propagates. The result is null when every loader fails.
        /// </summary>
        private static TSqlParser TryLoad(params Func<TSqlParser>[] loaders)
        {
            foreach (var loader in loaders)
            {
                try
                {
                    return loader();
                }
                catch (TypeLoadException)
                {
                }
            }
            return null;
        }

        ///<summary>
        /// Gets the TSqlParser based on a server version
        ///</summary>
        ///<param name="serverVersion">Server version to parser for</param>
        ///<returns>Returns the TSqlParser for usage</returns>
        public static TSqlParser GetParser(DatabaseServerVersion serverVersion)
        {
            // For example, SqlServer2016 tries the 130 parser, then 120, and so on down to 80.
            // SqlServer2000 has no fallback, and unlisted versions return null.
            switch (serverVersion)
            {
                case DatabaseServerVersion.SqlServer2000:
                    return TryLoad(Load80Parser);
                case DatabaseServerVersion.SqlServer2005:
                    return TryLoad(Load90Parser, Load80Parser);
                case DatabaseServerVersion.SqlServer2008:
                    return TryLoad(Load100Parser, Load90Parser, Load80Parser);
                case DatabaseServerVersion.SqlServer2012:
                    return TryLoad(Load110Parser, Load100Parser, Load90Parser, Load80Parser);
                case DatabaseServerVersion.SqlServer2014:
                    return TryLoad(Load120Parser, Load110Parser, Load100Parser, Load90Parser, Load80Parser);
                case DatabaseServerVersion.SqlServer2016:
                    return TryLoad(Load130Parser, Load120Parser, Load110Parser, Load100Parser, Load90Parser, Load80Parser);
                case DatabaseServerVersion.SqlServer2017:
                    return TryLoad(Load140Parser, Load130Parser, Load120Parser, Load110Parser, Load100Parser, Load90Parser, Load80Parser);
                default:
                    return null;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Designed appropriately for assembly resolution.")]
        private static Assembly CurrentDomainOnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            // Only requests for ScriptDom 14.0 are redirected, trying 13.0, then 12.0, then 11.0.
            // Returning null leaves the failed load to the runtime.
            if (args.Name.StartsWith("Microsoft.SqlServer.TransactSql.ScriptDom, Version=14.0.0.0", StringComparison.OrdinalIgnoreCase))
            {
                return TryLoad("Microsoft.SqlServer.TransactSql.ScriptDom, Version=13.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
                       ?? TryLoad("Microsoft.SqlServer.TransactSql.ScriptDom, Version=12.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
                       ?? TryLoad("Microsoft.SqlServer.TransactSql.ScriptDom, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91");
            }
            return null;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exceptions not known.")]
        private static Assembly TryLoad(string assemblyString)
        {
            try
            {
                return Assembly.Load(assemblyString);
            }
            catch
            {
                return null;
            }
        }
    }
}
