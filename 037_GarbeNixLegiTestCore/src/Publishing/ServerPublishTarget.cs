using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Publishing
{
    /// <summary>
    /// Provides a publishing target that publishes output to <b>LegiTest</b> Server.
    /// </summary>
    /// <docs group="Publish Target">
    /// 
    /// <br /><br />Publish targets define where the external test artifacts will be published.
    /// <br /><br />
    /// The <see cref="ServerPublishTarget"/> publish target allows external test artifacts to be published to <a href="Administration_Home.htm">LegiTest Server</a>.
    /// <br /><br />
    /// <h2>Constructor</h2>
    /// <br />
    /// The <see cref="ServerPublishTarget"/> publishing target can be initialized with the following code:
    /// <code>
    /// ServerPublishTarget target = new ServerPublishTarget("http://servername.example:17012");
    /// </code>
    /// <h2>Usage</h2>
    /// <br />
    /// The following code shows how to publish a test project to <b>LegiTest</b> Server with the <see cref="ServerPublishTarget"/> publish target:
    /// <code>
    /// // Path to output files, relative to msbuild project
    /// string relativeSourcePath = @"..\EngineTests\bin\Debug\";
    /// // Get the absolute path
    /// string artifactsDirectory = Path.GetFullPath(relativeSourcePath);
    /// // Get main assembly path
    /// string outputPath = Path.Combine(artifactsDirectory, "EngineTests.dll");
    /// // The LegiTest Server URL.
    /// string serverUrl = "http://servername.example:17012";
    /// 
    /// // Create a publish target
    /// ServerPublishTarget target = new ServerPublishTarget(serverUrl);
    /// 
    /// // Additional referenced assemblies
    /// var references = new List&lt;string&gt;();
    /// references.Add(Path.Combine(artifactsDirectory, "GarbeNix.LegiTest.Core.dll"));
    /// 
    /// // Test parameter sets, from params.xml
    /// var testParameterSets = new List&lt;PublishableParameterSet&gt;();
    /// testParameterSets.Add(new PublishableParameterSet(new  TestParameterSet(..) );
    /// 
    /// // Whether to run tests on publish 
    /// bool runTestsAfterPublish = true;
    /// 
    /// // Publish output to LegiTest Server 
    /// target.Publish(outputPath, references, testParameterSets, runTestsAfterPublish);
    /// </code>
    /// </docs>
    public class ServerPublishTarget : IPublishTarget
    {
        private readonly string _serverAddress;

        /// <summary>
        /// Initializes a new instance of the <see cref="ServerPublishTarget"/> class.
        /// </summary>
        /// <param name="serverUrl">The <b>LegiTest</b> Server URL.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="serverUrl"/> is <see langword="null"/> or consists of only whitespace.
        /// </exception>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "0#",
            Justification = "Compatibility with TestSuite.ServerUrl.")]
        public ServerPublishTarget(String serverUrl)
        {
            if (String.IsNullOrWhiteSpace(serverUrl))
            {
                throw new ArgumentNullException("serverUrl");
            }

            // Kept as the raw string. It is not parsed as a URI here, so a malformed address shows
            // up only at publish time.
            _serverAddress = serverUrl;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool IsValid
        {
            // Always true. Whether the server can be reached is not checked until Publish.
            get { return true; }
        }

        /// <summary>
        /// Gets the <b>LegiTest</b> server address.
        /// </summary>
        /// <value>The server address.</value>
        public string ServerAddress
        {
            get { return _serverAddress; }
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return ServerAddress; }
        }

        /// <summary>
        /// Gets a string that describes the current target.
        /// </summary>
        /// <value>A <b>LegiTest</b> Server URL.</value>
        public String TargetDescription
        {
            get { return ServerAddress; }
        }

        /// <summary>
        /// Publishes to the LegiTest Server.
        /// </summary>
        /// <param name="mainAssemblyPath">The main assembly path.</param>
        /// <param name="referencedAssemblyPaths">The referenced assembly paths.</param>
        /// <param name="parameterSets">The parameter sets.</param>
        /// <param name="runTestsAfterPublish">if set to <c>true</c> the tests will be run after publish.</param>
        /// <returns><c>true</c> if publish is successful; otherwise, <c>false</c>.</returns>
        [SuppressMessage("Microsoft.Usage", "CA2234:PassSystemUriObjectsInsteadOfStrings",
            Justification = "Compatibility with TestSuite.ServerUrl.")]
        public bool Publish(string mainAssemblyPath, IEnumerable<string> referencedAssemblyPaths,
            ICollection<PublishableParameterSet> parameterSets, bool runTestsAfterPublish)
        {
            // All arguments go straight to BuildPublisher, so argument checks and the return value
            // come from there.
            return BuildPublisher.PublishOutput(ServerAddress, mainAssemblyPath,
                referencedAssemblyPaths, parameterSets, runTestsAfterPublish);
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Formatted with the current culture from a localized resource, so the text follows
            // the UI language.
            return String.Format(CultureInfo.CurrentCulture, Strings.ServerPublishTarget_ToString_LegiTest_Server___0_,
                ServerAddress);
        }
    }
}
