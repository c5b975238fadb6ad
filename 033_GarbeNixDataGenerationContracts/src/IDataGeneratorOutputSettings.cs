/*
 * Settings that produce values for a column. Flags tell which modes (explicit, random, sequential)
 * are possible, and ApplyConstraintsFrom takes constraints from a column. ApplySeed takes a seed,
 * and IDataErrorInfo supplies validation messages.
 */
using System;
using System.ComponentModel;
using GarbeNix.Common.Serialization;
using System.Xml.Serialization;
using GarbeNix.Common.Messages;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGeneratorOutputSettings : IXElementSerializable, INotifyPropertyChanged, ICloneable, IDataErrorInfo
    {
        bool CanGenerateExplicitValues { get; }

        bool CanGenerateRandomValues { get; }

        bool CanGenerateSequentialValues { get; }

        IDataGenerationColumn DataGenerationColumn { get; set; }

        bool IsUseExplicitValue { get; set; }

        Type DataType { get; }

        Guid Id { get; }

        /// <summary>
        /// This flag is left out of XmlSerializer output.
        /// </summary>
        [XmlIgnore]
        bool IsErrorPresent { get; }

        bool IsNullable { get; }
        
        object GenerateOutput();
        
        void ApplySeed(int seed);

        void ApplyConstraintsFrom(IDataGenerationColumn column);
    }

    /// <summary>
    /// The typed variant adds an explicit value of T and a typed generator beside the
    /// object-returning one.
    /// </summary>
    public interface IDataGeneratorOutputSettings<T> : IDataGeneratorOutputSettings
    {
        T ExplicitValue { get; set; }

        T GenerateTypeOutput();
    }
}
