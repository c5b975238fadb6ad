using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Security;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Provides common helper methods for working with Assemblies.
	/// </summary>
	public static class AssemblyHelper {
		/// <summary>
		/// Extracts the content of a resource.
		/// </summary>
		/// <param name="assembly">The assembly.</param>
		/// <param name="resourceName">The name of the resource.</param>
		/// <returns>The content of the resource in a string.</returns>
		[SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "Reviewed")]
		public static string ExtractResource(Assembly assembly, string resourceName) {
			if(assembly == null)
				throw new ArgumentNullException("assembly");
			// An empty name is rejected with the same ArgumentNullException as null.
			if(string.IsNullOrEmpty(resourceName))
				throw new ArgumentNullException("resourceName");

			// ReSharper disable AssignNullToNotNullAttribute
			Stream stream = null;

			try {
				stream = assembly.GetManifestResourceStream(resourceName);

				// GetManifestResourceStream returns null for an unknown name; this is reported as
				// ArgumentException naming the resource.
				if(stream == null)
					throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, @"A resource named {0} could not be found.", resourceName), "resourceName");

				using(var sr = new StreamReader(stream)) {
					// StreamReader detects the encoding from a byte order mark and otherwise reads
					// UTF-8.
					return sr.ReadToEnd();
				}
			}
			finally {
				// Also covers failures before the reader exists. Stream.Dispose tolerates the
				// second call after the using block.
				if(stream != null) stream.Dispose();
			}

			// ReSharper restore AssignNullToNotNullAttribute
		}

		/// <summary>
		/// Determines whether [is assembly already loaded] [the specified assembly name].
		/// </summary>
		/// <param name="assemblyPath">Name of the assembly.</param>
		/// <param name="loadFromPath"> If <c>true</c>, calls Assembly.ReflectionOnlyLoadFrom rather than Assembly.ReflectionOnlyLoad.</param>
		/// <returns>
		/// 	<c>true</c> if [is assembly already loaded] [the specified assembly name]; otherwise, <c>false</c>.
		/// </returns>
		public static bool DoesAssemblyExist(string assemblyPath, bool loadFromPath) {
			if(assemblyPath == null) throw new ArgumentNullException("assemblyPath");

			// Only the listed load failures map to false; any other exception propagates to the
			// caller.
			try {
				// ReflectionOnlyLoad takes an assembly display name, ReflectionOnlyLoadFrom a file
				// path. The loaded assembly is inspected only, its code cannot run.
				Assembly assembly = loadFromPath ? Assembly.ReflectionOnlyLoadFrom(assemblyPath) : Assembly.ReflectionOnlyLoad(assemblyPath);

				if(assembly != null)
					return true;
			}
			catch(FileNotFoundException) {
				return false;
			}
			catch(FileLoadException) {
				return false;
			}
			catch(BadImageFormatException) {
				return false;
			}
			catch(SecurityException) {
				return false;
			}
			catch(PathTooLongException) {
				return false;
			}
			catch(ArgumentException) {
				return false;
			}

			return false;
		}
	}
}
