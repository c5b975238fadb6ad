/*
 * Contract for one column taking part in data generation. It combines the column's schema facts
 * (type, length, precision, nullability, and key and identity flags) with the generator and output
 * chosen to fill it. Every property is settable and changes are observable, so views can bind to
 * it directly, and the column links back to its owning table.
 */
using System;
using System.ComponentModel;
using System.Xml.Linq;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGenerationColumn : INotifyPropertyChanged, IXElementSerializable
    {
        bool CanExcludeFromDataGeneration { get; set; }

        bool CanIncludeInDataGeneration { get; set; }

        int CharacterMaxLength { get; set; }

        string CharacterSetName { get; set; }

        IDataGenerator DataGenerator { get; set; }
        
        IDataGeneratorOutput DataGeneratorOutput { get; set; }

        string DataType { get; set; }

        string DataTypeDisplay { get; set; }

        /// <summary>
        /// Date bounds are paired here, while the numeric bounds further down are held as doubles.
        /// </summary>
        DateTime DateTimeMaxLimit { get; set; }

        DateTime DateTimeMinLimit { get; set; }

        short DateTimePrecision { get; set; }

        string DefaultValue { get; set; }

        Type InternalDataType { get; set; }

        bool IsComputed { get; set; }

        bool IsForeignKey { get; set; }

        bool IsIdentity { get; set; }
        
        bool IsIncludedInDataGeneration { get; set; }

        bool IsNullable { get; set; }

        string Name { get; set; }

        byte NumericPrecision { get; set; }

        int NumericScale { get; set; }

        int OrdinalPosition { get; set; }

        /// <summary>
        /// The column holds its own back-reference, which pairs with the table's Columns
        /// collection.
        /// </summary>
        IDataGenerationTable ParentTable { get; set; }

        double NumericMaxLimit { get; set; }

        double NumericMinLimit { get; set; }

        bool IsLimitedValues { get; set; }

        bool IsSupportedDataType { get; set; }
        
        /// <summary>
        /// Reading needs the solution as context in addition to the XML element.
        /// </summary>
        void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution);

        void UnAssignDataGeneratorOutputSettings();
    }
}
