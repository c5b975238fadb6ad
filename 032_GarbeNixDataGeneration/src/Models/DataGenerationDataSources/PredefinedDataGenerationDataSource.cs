/*
 * Declares the predefined value data source type. It passes its element name and fixed Id to the
 * base class and supplies a localized display name. Its reading, writing, editing and row
 * generation overrides each throw NotSupportedException.
 */
namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Linq;
    using Contracts;

    /// <summary>
    ///     A data generator data source capable of generating values from a predefined vlaue.
    /// </summary>
    public sealed class PredefinedDataGenerationDataSource : DataGenerationDataSourceBase
    {
        /// <summary>
        /// Each instance parses this same string, so every predefined source carries an identical
        /// Id.
        /// </summary>
        private const string PredefinedDataGenerationDataSourceId = "{7067F65D-DF17-4269-9898-54F95EA5829E}";
        private const string PredefinedSourceElementName = "PredefinedSource";

        public PredefinedDataGenerationDataSource()
            : base(PredefinedSourceElementName, new Guid(PredefinedDataGenerationDataSourceId))
        {
        }

        public override string DisplayName
        {
            get
            {
                return Properties.Strings.PredefinedDataSource;
            }
        }

        /// <summary>
        /// The new instance has no outputs, and its Name falls back to DisplayName until a name is
        /// set.
        /// </summary>
        public override IDataGenerator CreateNewInstance()
        {
            return new PredefinedDataGenerationDataSource();
        }

        public override void FromXElement(XElement element)
        {
            throw new NotSupportedException();
        }

        public override void GenerateNextRow()
        {
            throw new NotSupportedException();
        }

        public override GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// BeginEdit in the base class calls ToXElement, so starting an edit on this source throws
        /// as well.
        /// </summary>
        public override XElement ToXElement()
        {
            throw new NotSupportedException();
        }
    }
}
