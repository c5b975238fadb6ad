using System;
using GarbeNix.Common.Parameterization;

namespace GarbeNix.DataGeneration.Helpers
{
    /// <summary>
    /// Parameterization provider for data generation solutions.
    /// </summary>
    public class DataGenerationParameterizationProvider
        : ParameterizationProviderBase
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of the <see cref="DataGenerationParameterizationProvider"/> class.
        /// </summary>
        /// <param name="dataGenerationSolutionUniqueId">The unique ID for the data generation solution</param>
        public DataGenerationParameterizationProvider(Guid dataGenerationSolutionUniqueId)
            : base(dataGenerationSolutionUniqueId, typeof(DataGenerationParameterizationProvider))
        {
        }

        #endregion

        #region ParameterizationProviderBase Overrides

        /// <summary>
        /// Gets the specific folder path to use when storing instances
        /// of the parameterization data.
        /// </summary>
        public override string SpecialFolderPathExtension
        {
            get
            {
                // The path starts with a backslash, so it is appended to a base folder path.
                return @"\GarbeNix\BI xPress\Data Generation";
            }
        }

        #endregion
    }
}
