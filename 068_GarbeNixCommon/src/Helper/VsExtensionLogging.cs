/*
 * Supplies one log4net logger whose configuration is loaded on first use. The file is
 * ConfigurationFileName in the directory of AssemblyLocation, so both properties must be set
 * before Logger is first read.
 */
using System;
using System.IO;
using log4net;
using log4net.Config;

namespace GarbeNix.Common.Helper {

	public static class VsExtensionLogging {
		#region Constants and Fields

		private static String ConfigurationFile;
		private static String Location;
		private static readonly Lazy< ILog > _Logger = new Lazy< ILog >( () => LogManager.GetLogger( typeof( VsExtensionLogging ) ) );

		#endregion

		#region Public Properties

		public static String ConfigurationFileName {
			get {
				return ConfigurationFile;
			}
			set {
				ConfigurationFile = value;
			}
		}

		public static String AssemblyLocation {
			get {
				return Location;
			}
			set {
				Location = value;
			}
		}

		/// <summary>
		/// Configuration runs before the lazy logger is created; once the logger exists, later
		/// reads skip it.
		/// </summary>
		public static ILog Logger {
			get {
				if( _Logger.IsValueCreated ) {
					return _Logger.Value;
				}
				// if it isn't
				ConfigureLog();
				return _Logger.Value;
			}
		}
		#endregion

		#region Methods

		private static void ConfigureLog() {
			// ConfigureAndWatch also reloads the file whenever it changes.
			XmlConfigurator.ConfigureAndWatch( new FileInfo( Path.Combine( Path.GetDirectoryName( AssemblyLocation ) ?? String.Empty, ConfigurationFileName ) ) );
		}

		#endregion
	}
}
