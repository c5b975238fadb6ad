/*
 * Keeps one process-wide ConnectorConfiguration, loaded lazily from an XML file under the user's
 * application data folder and saved back to it on a thread-pool thread. GetConfiguration caches
 * its first result, so later calls return the same instance; callers change that instance and then
 * call SaveConfiguration to persist it. A missing file, or one that fails with an I/O or XML
 * error, yields a fresh default configuration instead of an exception.
 */
using System;
using System.IO;
using System.Threading;
using System.Xml;

using GarbeNix.Common.Helper;

namespace GarbeNix.DocxPressConnector.Helper
{
    internal static class ConnectorConfigurationProvider
    {
        /// <summary>
        /// Shared cache; null until GetConfiguration first runs, and SaveConfiguration writes
        /// whatever instance is held here.
        /// </summary>
        private static ConnectorConfiguration _currentConfiguration;
        private static readonly String ConfigurationFileName = String.Concat(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"\GarbeNix\DocxPressServer\ConnectorConfiguration.xml");

        #region HasConfiguration

        public static Boolean HasConfiguration
        {
            get
            {
                return File.Exists(ConfigurationFileName);
            }
        }

        #endregion HasConfiguration

        #region GetConfiguration

        public static ConnectorConfiguration GetConfiguration()
        {
            if (_currentConfiguration != null)
            {
                return _currentConfiguration;
            }

            if (File.Exists(ConfigurationFileName))
            {
                try
                {
                    _currentConfiguration = new ConnectorConfiguration();
                    _currentConfiguration.LoadContentFrom(ConfigurationFileName);
                }
                catch (IOException)
                {
                    // Discards the partly loaded instance so the fallback below creates a fresh
                    // default one.
                    _currentConfiguration = null;
                }
                catch (XmlException)
                {
                    _currentConfiguration = null;
                }
            }

            // The default is cached too, so a file that appears on disk later isn't read until the
            // process restarts.
            return _currentConfiguration ?? (_currentConfiguration = new ConnectorConfiguration());
        }

        #endregion GetConfiguration

        #region SaveConfiguration

        public static void SaveConfiguration()
        {
            FileHelper.EnsureDirectoryExistsForFile(ConfigurationFileName);

            #region Save

            // The write runs off the calling thread, so SaveConfiguration returns before the file
            // exists; the shared instance is read at write time, so changes made in between are
            // included.
            ThreadPool.QueueUserWorkItem(
                _ =>
                {
                    try
                    {
                        _currentConfiguration.SaveContentTo(ConfigurationFileName);
                    }
                    catch (IOException)
                    {
                        // On an I/O error, waits five seconds and retries once; a second failure
                        // is dropped silently.
                        Thread.Sleep(5000);

                        try
                        {
                            _currentConfiguration.SaveContentTo(ConfigurationFileName);
                        }
                        catch (IOException)
                        {
                            /* Try once more after five seconds and then be done. */
                        }
                    }
                });

            #endregion Save
        }

        #endregion SaveConfiguration
    }
}
