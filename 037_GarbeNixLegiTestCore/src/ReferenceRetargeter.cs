/*
 * Hooks the current AppDomain's AssemblyResolve event so that failed loads of nunit.framework,
 * newtonsoft.json or log4net are answered by loading that assembly by its bare simple name.
 * Initialize must run before the failing load. For nunit.framework, the found assembly is returned
 * only if it is version 2.4 or later. Any other name, or a load that throws one of the caught
 * exceptions, falls through to null.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;

namespace GarbeNix.LegiTest.Core
{
	/// <summary>
	/// A utility class that helps resolve version mismatches for nunit.framework.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Retargeter", Justification = "Is correct.")]
	public static class ReferenceRetargeter
	{
		/// <summary>
		/// Initializes the re-targeter, hooking it's retargeting method into AppDomain.AssemblyResolve
		///  to correct hard-coded assembly names to what can be found on the system.
		/// </summary>
		public static void Initialize()
		{
			lock (initSyncRoot)
			{
				// The flag, checked under the lock, keeps repeated or concurrent calls from
				// attaching the handler twice.
				if (!initialized)
				{
					System.AppDomain.CurrentDomain.AssemblyResolve += Retarget;
					initialized = true;
				}
			}
		}

		private static bool initialized;
		private static readonly object initSyncRoot = new object();

		private static System.Reflection.Assembly Retarget(object sender, System.ResolveEventArgs args)
		{
			// The trailing comma and space also exclude longer names that merely begin with
			// nunit.framework.
			if (args.Name.StartsWith("nunit.framework, ", System.StringComparison.OrdinalIgnoreCase))
			{
				try
				{
					System.Reflection.Assembly nunitFramework = Assembly.Load("nunit.framework");
					// For example, 2.6.4 or 3.0 is accepted, but 2.2 is not and falls through to
					// null.
					System.Version nunitFrameworkVersion = nunitFramework.GetName().Version;
					// ReSharper disable once ConvertIfStatementToSwitchStatement
					if (nunitFrameworkVersion.Major > 2 ||
						(nunitFrameworkVersion.Major == 2 && nunitFrameworkVersion.Minor >= 4))
					{
						return nunitFramework;
					}
				}
				catch (System.IO.FileNotFoundException) { }
				catch (System.IO.FileLoadException) { }
				catch (BadImageFormatException) { }
			}

			if (args.Name.StartsWith("newtonsoft.json, ", System.StringComparison.OrdinalIgnoreCase))
			{
				try
				{
					return System.Reflection.Assembly.Load("newtonsoft.json");
				}
				catch (FileNotFoundException) { }
				catch (FileLoadException) { }
				catch (BadImageFormatException) { }
			}

			if (args.Name.StartsWith("log4net, ", System.StringComparison.OrdinalIgnoreCase))
			{
				try
				{
					return System.Reflection.Assembly.Load("log4net");
				}
				catch (FileNotFoundException) { }
				catch (FileLoadException) { }
				catch (BadImageFormatException) { }
			}

			return null;
		}
	}
}
