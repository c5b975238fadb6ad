using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Publishing
{
    /// <summary>
    /// Provides configuration settings for the publishing of a test suite or tests.
    /// </summary>
    public class PublishTargetConfiguration
    {
        private readonly List<PublishableParameterSet> _parameterSets;

        /// <summary>
        /// Initializes a new instance of the <see cref="PublishTargetConfiguration" /> class.
        /// </summary>
        /// <param name="parameterSets">The parameter sets.</param>
        /// <exception cref="ArgumentNullException"><paramref name="parameterSets" /> is <see langword="null" />.</exception>
        public PublishTargetConfiguration(IEnumerable<PublishableParameterSet> parameterSets)
        {
            if (parameterSets == null)
            {
                throw new ArgumentNullException("parameterSets");
            }

            // Takes a snapshot of the sequence. The set objects are shared with the caller, so the
            // getter's edits reach them too.
            _parameterSets = parameterSets.ToList();
        }

        /// <summary>
        /// Gets the parameter sets, with relevant changes made based on the publish configuration.
        /// </summary>
        /// <value>The parameter sets.</value>
        public IList<PublishableParameterSet> ParameterSets
        {
            // Each read rewrites the parameters in place. Reading twice gives the same result,
            // because the writes are add-or-update or remove. A ResultsMode not listed in the
            // switch leaves the parameters as they are.
            get
            {
                foreach (PublishableParameterSet parameterSet in _parameterSets)
                {
                    switch (ResultsMode)
                    {
                        case ResultsPublishingMode.SetAllToPublish:
                            parameterSet.Parameters.AddOrUpdateParameter("LegiTestServerUrl",
                                ResultsServerUrl);
                            parameterSet.Parameters.AddOrUpdateParameter(
                                "PublishResultsToLegiTestServer", true);
                            break;
                        case ResultsPublishingMode.SetAllToNotPublish:
                            parameterSet.Parameters.AddOrUpdateParameter(
                                "PublishResultsToLegiTestServer", false);
                            break;
                        case ResultsPublishingMode.RemoveSettings:
                            parameterSet.Parameters.RemoveParameter("LegiTestServerUrl");
                            parameterSet.Parameters.RemoveParameter(
                                "PublishResultsToLegiTestServer");
                            break;
                    }
                }
                // Sets left with no parameters are dropped. For example, a set holding only the
                // two server keys disappears under RemoveSettings.
                return _parameterSets.Where(x => x.Parameters.HasValues).ToList();
            }
        }

        /// <summary>
        /// Gets or sets the selected target.
        /// </summary>
        /// <value>The selected target.</value>
        public IPublishTarget SelectedTarget { get; set; }

        /// <summary>
        /// Gets or sets the results server URL.
        /// </summary>
        /// <value>The results server URL.</value>
        [SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings",
            Justification = "Compatibility with TestSuite.ServerUrl.")]
        public string ResultsServerUrl { get; set; }

        /// <summary>
        /// Gets or sets the results mode.
        /// </summary>
        /// <value>The results mode.</value>
        public ResultsPublishingMode ResultsMode { get; set; }

        /// <summary>
        /// Gets or sets the name of the build configuration.
        /// </summary>
        /// <value>The name of the build configuration.</value>
        public string BuildConfiguration { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the tests will be run after publish completes.
        /// </summary>
        /// <value><c>true</c> if [run tests after publish]; otherwise, <c>false</c>.</value>
        public bool RunTestsAfterPublish { get; set; }
    }
}
