/*
 * Registers a flat file data source type with a fixed element name, a fixed Id and a localized
 * display name. Every row generation, editing and serialization override it has throws
 * NotSupportedException.
 */
namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Linq;
    using Contracts;

    /// <summary>
    ///     The Flat File Data Generation Data Source.
    /// </summary>
    public sealed class FlatFileDataGenerationDataSource : DataGenerationDataSourceBase
    {
        /// <summary>
        /// Every instance parses this same string, so all flat file sources share one Id.
        /// </summary>
        private const string FlatFileDataGenerationDataSourceId = "{9EBDD24D-050D-46CB-B2D3-08BAA488349A}";
        private const string FlatFileSourceElementName = "FlatFileSource";

        public FlatFileDataGenerationDataSource() : base(FlatFileSourceElementName, new Guid(FlatFileDataGenerationDataSourceId))
        {
        }

        public override string DisplayName
        {
            get
            {
                return Properties.Strings.FlatFileDataSource;
            }
        }

        public override IDataGenerator CreateNewInstance()
        {
            return new FlatFileDataGenerationDataSource();
        }

        /// <summary>
        /// Because this override throws, the base checks on the element name and the loading of
        /// outputs are never reached.
        /// </summary>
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
        /// The base BeginEdit takes its snapshot through ToXElement, so starting an edit on this
        /// source throws too.
        /// </summary>
        public override XElement ToXElement()
        {
            throw new NotSupportedException();
        }
    }
}
