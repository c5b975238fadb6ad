namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel.Composition;
    using System.Linq;
    using System.Xml.Linq;
    using Common.Helper;
    using Contracts;
    using DefaultDataGenerator;
    using Factories;
    using GeneratorInterfaces;
    using Properties;

    /// <summary>
    /// Chains child generators: each element supplies RowCount rows in turn, and after the last
    /// element the cycle starts again at the first.
    /// </summary>
    [Export(typeof(IDataGenerator))]
    public sealed class StackedDataSource : DataGenerationDataSourceBase
    {
        private const string StackedDataGenerationDataSourceId = "{F222FAA0-E709-46FD-A036-461EDDEEF786}";
        private const string StackedDataSourceElementName = "StackedDataSource";
        private const string ElementsElementName = "Elements";

        private int _currentElementRowCount;
        private int _currentElementIndex;
        private int? _seed;
        /// <summary>
        /// Stands in for any element that has no data generator.
        /// </summary>
        private readonly IDataGenerator _randomDataGenerator = new RandomDataGenerator();

        public StackedDataSource()
            : base(StackedDataSourceElementName, new Guid(StackedDataGenerationDataSourceId))
        {
            Elements = new ObservableCollection<StackedDataSourceElement>();
            _randomDataGenerator.LoadOutputs();
        }

        public override string DisplayName
        {
            get
            {
                return Strings.StackedDataSource_DisplayName_Stacked_Data_Source;
            }
        }

        public ObservableCollection<StackedDataSourceElement> Elements
        {
            get;
            private set;
        }

        public void AddElement(IDataGenerator dataGenerator, int rowCount)
        {
            Elements.Add(new StackedDataSourceElement(dataGenerator, rowCount));

            //// Outputs are regenerated as soon as any element holds a populated data generator.
            if (Elements.Any(x => x.DataGenerator != null && x.DataGenerator.Id != Guid.Empty))
            {
                CreateOutputs();
            }
        }

        private void CreateOutputs()
        {
            //// Generate outputs based upon the first generator in the stack whose outputs
            //// all have settings configured.
            Outputs.Clear();

            // The stack's outputs mirror the first populated element whose outputs all have
            // settings, so later elements are matched to them by position.
            var generator = Elements.FirstOrDefault(x => x.DataGenerator != null
                                                        && x.DataGenerator.Id != Guid.Empty
                                                        && x.DataGenerator.Outputs.All(o => o.Settings != null));

            if (generator == null)
            {
                return;
            }

            generator.DataGenerator.Outputs.Each(x => Outputs.Add(new StackedDataSourceOutput
            {
                Name = x.Name,
                Settings = new DataSourceOutputSettings(x.Settings.DataType, x.Settings.IsNullable)
            }));
        }

        /// <summary>
        ///     Removes the specified element.
        /// </summary>
        /// <param name="element">The element to remove.</param>
        public void RemoveElement(StackedDataSourceElement element)
        {
            var index = Elements.IndexOf(element);
            if (index >= 0)
            {
                Elements.RemoveAt(index);
            }

            if (Elements.Count == 0)
            {
                Outputs.Clear();
            }
        }

        public override IDataGenerator CreateNewInstance()
        {
            return new StackedDataSource();
        }

        public override void FromXElement(XElement element)
        {
            base.FromXElement(element);

            element.DeserializeChildElements(ElementsElementName, Elements, _ => new StackedDataSourceElement());

            //// If deserializing the Data Source Elements completes, attempt to re-genrate
            //// Outputs from the derserialized data. Outputs will attempt to be regenerated again
            //// every time an element is added to this instance: when AddElement is invoked.
            CreateOutputs();
        }

        public override void GenerateNextRow()
        {
            // A row is generated at most once until ResetIsRowGenerated runs, so several consumers
            // asking for the same row get the same values.
            if (IsRowGenerated)
            {
                return;
            }

            // Requires at least one element; an empty stack throws here.
            var currentElement = Elements[_currentElementIndex];

            //// Advance the data generator when the row count for the current data generator has been reached.
            if (_currentElementRowCount >= currentElement.RowCount)
            {
                _currentElementRowCount = 0;
                _currentElementIndex++;
                // Wraps to the first element after the last, so the stack cycles without end.
                _currentElementIndex %= Elements.Count;
                currentElement = Elements[_currentElementIndex];

                //// Point output logic from the new data generator to this one.
                ApplyOutputTargets(currentElement);
            }

            //// Generate the row from any existing data generator. If a data generator is not available
            //// then generate random data instead.
            (currentElement.DataGenerator ?? _randomDataGenerator).GenerateNextRow();

            _currentElementRowCount++;
            IsRowGenerated = true;
        }

        /// <summary>
        ///     Applies the appropriate output targets.
        /// </summary>
        /// <param name="current">The stacked data generator.</param>
        private void ApplyOutputTargets(StackedDataSourceElement current)
        {
            //// Only should set the generator's output logics at the appropriate chainin point, such
            //// that the upstream outputs will end up being driven by the correct source. See assumed
            //// point of chainin in GenerateNextRow().
            if (current == null)
            {
                return;
            }

            var stackedDataSourceOutputs = Outputs.OfType<StackedDataSourceOutput>().ToList();

            if (current.DataGenerator != null)
            {
                //// Point the outputs of the stack to the outputs in the individual element.
                var currentOutputs = current.DataGenerator.Outputs;
                for (var i = 0; i < stackedDataSourceOutputs.Count; i++)
                {
                    // Matched by index; a stack output with no counterpart in the element gets a
                    // null target.
                    stackedDataSourceOutputs[i].SetTarget(currentOutputs.Count > i ? currentOutputs[i] : null);
                }
            }
            else
            {
                //// Point the outputs of the stack to outputs on this instance of the random data source.
                _randomDataGenerator.Outputs.Clear();
                foreach (var output in stackedDataSourceOutputs)
                {
                    DefaultDataGeneratorOutput generatedOutput = null;

                    // Random output is only created when the stack output has a column to take a
                    // type from; otherwise the target is null.
                    if (output.Settings != null && output.Settings.DataGenerationColumn != null)
                    {
                        generatedOutput = new DefaultDataGeneratorOutput(output.Name, DataGeneratorOutputSettingsFactory.CreateOutputSettings(output.Settings.DataGenerationColumn.InternalDataType));
                        _randomDataGenerator.Outputs.Add(generatedOutput);
                    }

                    output.SetTarget(generatedOutput);
                }

                if (_seed.HasValue)
                {
                    // Offsetting by 4729 per element position gives each random stretch its own
                    // sequence yet keeps it repeatable. For example, seed 100 at the second
                    // element gives 100 + 4729 * 2 = 9558.
                    _randomDataGenerator.ApplySeed(_seed.Value + (4729 * (_currentElementIndex + 1)));
                }
            }
        }

        public override XElement ToXElement()
        {
            var element = base.ToXElement();
            element.Add(Elements.ToXElement(ElementsElementName));

            return element;
        }

        private void RunGeneratorActions(Action<IDataGenerator> generatorAction)
        {
            if (generatorAction == null)
            {
                throw new ArgumentNullException("generatorAction");
            }

            //// Invoke the specified method on all underlying data generators.
            //// The reset and rebuild should be applied to all underlying generators, regardless
            //// of the current generator.
            Elements.Where(x => x.DataGenerator != null).Each(x => generatorAction(x.DataGenerator));
        }

        public override void ClearData()
        {
            base.ClearData();
            // Restarts the stack at the first element so a new run begins from its first row.
            _currentElementIndex = 0;
            _currentElementRowCount = 0;

            RunGeneratorActions(x => x.ClearData());
        }

        public override GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs)
        {
            return new StackedDataSourceEditor(solution, this);
        }

        public override void ResetIsRowGenerated()
        {
            base.ResetIsRowGenerated();

            RunGeneratorActions(x => x.ResetIsRowGenerated());
        }

        public override void Execute()
        {
            base.Execute();

            ApplyOutputTargets(Elements.FirstOrDefault());
            RunGeneratorActions(x => x.Execute());
        }

        public override void ClearGeneratedValues()
        {
            base.ClearGeneratedValues();

            RunGeneratorActions(x => x.ClearGeneratedValues());
        }

        public override void LoadOutputs()
        {
            base.LoadOutputs();

            RunGeneratorActions(x => x.LoadOutputs());
        }

        public override void ApplySeed(int seed)
        {
            base.ApplySeed(seed);
            _seed = seed;

            for (var i = 0; i < Elements.Count; i++)
            {
                var currentElement = Elements[i].DataGenerator;
                if (currentElement != null)
                {
                    // Uses the same per-position offset as the random fallback, so element i gets
                    // seed + (i + 1) * 4729.
                    currentElement.ApplySeed(seed + ((i + 1) * 4729));
                }
            }
        }
    }
}
