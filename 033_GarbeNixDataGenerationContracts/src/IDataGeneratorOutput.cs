/*
 * Contract for one named value a generator produces, with its settings and a cached generated
 * value that can be read, set or cleared, plus cloning and XML serialization.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Messages;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGeneratorOutput : INotifyPropertyChanged, ICloneable, IXElementSerializable
    {
        string Name { get; set; }

        Guid Id { get; }

        IDataGeneratorOutputSettings Settings { get; }
        
        void ClearGeneratedValues();

        object GenerateOutput();

        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate, as cost is not known.")]
        object GetGeneratedValue();

        /// <summary>
        /// Lets a value be stored from outside as well as produced by GenerateOutput.
        /// </summary>
        void SetGeneratedValue(object value);
    }
}
