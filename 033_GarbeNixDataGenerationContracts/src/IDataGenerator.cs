/*
 * Contract for a data generator that owns a list of outputs. It can be seeded, executed, stepped
 * row by row and cleared, and it can build a fresh instance of itself and a WPF editor. It picks
 * the most suitable output for a given column and supports begin, cancel and end editing through
 * IEditableObject.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGenerator : INotifyPropertyChanged, IXElementSerializable, IEditableObject
    {
        string DisplayName { get; }

        Guid Id { get; }

        bool IsRowGenerated { get; }

        string Name { get; set; }

        IList<IDataGeneratorOutput> Outputs { get; }

        string ElementName { get; }

        IDataGenerationSolution Solution { get; set; }
        
        void ApplySeed(int seed);

        void Execute();

        void ClearData();

        void ClearGeneratedValues();

        IDataGenerator CreateNewInstance();

        IDataGeneratorOutput DetectBestAvailableOutputForColumn(IDataGenerationColumn column);

        void ResetIsRowGenerated();

        void GenerateNextRow();

        void LoadOutputs();

        GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs);
    }
}
