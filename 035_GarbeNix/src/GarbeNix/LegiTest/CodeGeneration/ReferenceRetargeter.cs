/*
 * Hooks the current AppDomain's assembly resolution so that a failed bind to nunit.framework or
 * newtonsoft.json is retried by simple name, whatever version was requested. Initialize must run
 * before those loads; later calls do nothing. Load failures yield null, so the runtime reports its
 * own binding error.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;

namespace GarbeNix.LegiTest.CodeGeneration
{
	/// <summary>
	/// Helper class that works around assembly reference binding issues.
	/// </summary>
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Retargeter", Justification = "Is correct.")]
	public static class ReferenceRetargeter
	{
		private static bool initialized = false;
		private static readonly object InitializationLock = new object();

		public static void Initialize()
		{
			lock (InitializationLock)
			{
				// The flag is checked under the lock so concurrent callers subscribe the handler
				// only once.
				if (!initialized)
				{
					AppDomain.CurrentDomain.AssemblyResolve += CurrentDomainAssemblyResolve;
					initialized = true;
				}
			}
		}

		private static Assembly CurrentDomainAssemblyResolve(object sender, ResolveEventArgs args)
		{
			// The trailing comma-space matches full names such as "nunit.framework, Version=..."
			// but not longer names sharing the prefix.
			if (args.Name.StartsWith(
				"nunit.framework, ",
				StringComparison.OrdinalIgnoreCase))
			{
				try
				{
					var assembly = Assembly.Load("nunit.framework");
					var version = assembly.GetName().Version;

					// Versions below 2.4 are refused: 2.2 returns null, while 2.4 or 3.0 is
					// returned.
					if (version.Major < 2 ||
						(version.Major == 2 && version.Minor < 4))
					{
						return null;
					}

					return assembly;
				}
				catch (FileNotFoundException)
				{
				}
				catch (FileLoadException)
				{
				}
				catch (BadImageFormatException)
				{
				}
			}
			else if (args.Name.StartsWith(
				"newtonsoft.json, ",
				StringComparison.OrdinalIgnoreCase))
			{
				try
				{
					return Assembly.Load("newtonsoft.json");
				}
				catch (FileNotFoundException)
				{
				}
				catch (FileLoadException)
				{
				}
				catch (BadImageFormatException)
				{
				}
			}

			return null;
		}
	}
}
