namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.IO;
	using System.Runtime.Serialization;
	using System.Threading;

	using GarbeNix.Common.Helper;
	using GarbeNix.Common.Providers.Ssrs.Models;


	/// <summary>
	/// This class is responsible for interacting with the SSRS Monitoring Console Profile.
	/// </summary>
	public static class SsrsMonitoringConsoleProfileManager
	{
		#region Internal members

		/// <summary>
		/// SSRS Monitoring Console profile file name.
		/// </summary>
		internal const string SsrsMonitoringConsoleProfileFilename = "SsrsMonitoringConsole.profile";

		/// <summary>
		/// Underlying profile storage.
		/// </summary>
		private static SsrsMonitoringConsoleProfile _internalProfile;

		#endregion

		#region Protected members

		/// <summary>
		/// Default folder path for a user's profile data.
		/// </summary>
		internal static readonly string DefaultProfileFolderpath;

		#endregion

		#region Private members

		/// <summary>
		/// Synchronization lock.
		/// </summary>
		private static readonly ReaderWriterLockSlim ProfileLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);

		#endregion

		/// <summary>
		/// If the profile folder path is null, set it to it's default.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static SsrsMonitoringConsoleProfileManager()
		{
			// Static readonly fields start out null, so this test is always true on first run and
			// the path is always the default.
			if (DefaultProfileFolderpath == null)
			{
				// Resolves to the user's documents folder plus the fixed subfolder. Load and Save
				// both build the profile file path from it.
				DefaultProfileFolderpath = Path.Combine(
					Environment.GetFolderPath(Environment.SpecialFolder.Personal),
					@"GarbeNix\BI xPress");
			}
		}

		#region SsrsMonitoringConsoleProfile property

		/// <summary>
		/// Gets the SSRS Monitoring Console profile.
		/// </summary>
		/// <value>The SSRS Monitoring Console profile.</value>
		public static SsrsMonitoringConsoleProfile SsrsMonitoringConsoleProfile
		{
			get
			{
				// Creates an empty profile on first read, so callers never get null from the
				// getter. Only an explicit set to null can make Save throw.
				return _internalProfile ?? (_internalProfile = new SsrsMonitoringConsoleProfile());
			}
			set
			{
				_internalProfile = value;
			}
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Will load the SSRS Monitoring Console profile.
		/// </summary>
		public static void LoadSsrsMonitoringConsoleProfile()
		{
			// Loading takes only the read lock while it replaces the shared profile. Two loads can
			// therefore run at once, and the last one to finish wins.
			ProfileLock.EnterReadLock();
			try
			{
				string filepath = Path.Combine(DefaultProfileFolderpath, SsrsMonitoringConsoleProfileFilename);

				// if the file doesn't exist
				if (!File.Exists(filepath))
				{
					// then assume that it's either the initial first time load, or something caused the default profile to be deleted.
					SsrsMonitoringConsoleProfile = LoadDefaultSsrsMonitoringConsoleProfile();
				}
				else
				{
					var profile = new SsrsMonitoringConsoleProfile();
					// A file that is unreadable or malformed ends in one of the two catch blocks
					// below. There the profile is replaced by a fresh default instead of the error
					// being raised.
					profile.LoadContentFrom(filepath, true);
					SsrsMonitoringConsoleProfile = profile;
				}
			}
			catch (InvalidDataException)
			{
				// failed to deserialize from disk, load default profile
				SsrsMonitoringConsoleProfile = LoadDefaultSsrsMonitoringConsoleProfile();
			}
			catch (SerializationException)
			{
				// failed to deserialize from disk, load default profile
				SsrsMonitoringConsoleProfile = LoadDefaultSsrsMonitoringConsoleProfile();
			}
			finally
			{
				// With NoRecursion, this method must not be called again from inside itself or
				// from inside Save. Doing so would throw a LockRecursionException.
				ProfileLock.ExitReadLock();
			}
		}

		/// <summary>
		/// Save the profile.
		/// </summary>
		public static bool Save()
		{
			if (SsrsMonitoringConsoleProfile == null)
			{
				throw new InvalidDataException("The SSRS Monitoring Console Profile is invalid.  Unable to save.");
			}

			// Waits at most 10000 ms for readers to finish. If the wait times out, nothing is
			// written and false is returned so the caller can retry.
			bool acquiredLock = ProfileLock.TryEnterWriteLock(10000); // timeout in 10 seconds or try again.

			if (acquiredLock)
			{
				try
				{
					// make sure the directories exist
					TestAndCreateProfileDirectoriesIfNecessary();
					// The directory must exist before the file is written. Otherwise the write
					// would fail with DirectoryNotFoundException.
					string filepath = Path.Combine(DefaultProfileFolderpath, SsrsMonitoringConsoleProfileFilename);
					SsrsMonitoringConsoleProfile.SaveContentTo(filepath, true);
				}
				finally
				{
					ProfileLock.ExitWriteLock();
				}
			}
			return acquiredLock;
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Loads the default SSRS Monitoring Console profile
		/// </summary>
		private static SsrsMonitoringConsoleProfile LoadDefaultSsrsMonitoringConsoleProfile()
		{
			// The default is just a newly constructed profile. Whatever defaults it has come from
			// its constructor.
			return new SsrsMonitoringConsoleProfile();
		}

		/// <summary>
		/// Based on the <see cref="DefaultProfileFolderpath">profile folder path</see>, will test to
		/// make sure each segment exists, and if not, it will create it.
		/// </summary>
		private static void TestAndCreateProfileDirectoriesIfNecessary()
		{
			// make sure the directories exist
			var directoryInfo = new DirectoryInfo(DefaultProfileFolderpath);
			if (!directoryInfo.Exists)
			{
				// Create builds every missing parent folder in the path, not only the last one.
				directoryInfo.Create();
			}
		}

		#endregion
	}
}
