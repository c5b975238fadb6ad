/*
 * Produces an arithmetic sequence of doubles, one value per generated row, and pushes each value
 * into its outputs. The counter starts at Seed, moves by Increment on each later call, and goes
 * back to Seed once it passes Limit in the direction it is moving. ClearGeneratedValues rewinds
 * the counter. The three settings are stored as attributes on the base XML element, so
 * FromXElement and ToXElement must stay in step.
 */
namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.Xml.Linq;
    using Common.Helper;
    using Contracts;
    using CustomDataTypes;
    using DefaultDataGenerator;
    using Factories;
    using GeneratorInterfaces;
    using Properties;

    /// <summary>
    /// Exported as IDataGenerator so MEF composition can discover this generator type.
    /// </summary>
    [Export(typeof(IDataGenerator))]
    public class SequentialNumberDataSource : DataGenerationDataSourceBase
    {
        private const string IncrementAttributeName = "Increment";
        private const string LimitAttributeName = "Limit";
        private const string SeedAttributeName = "Seed";
        private const string SequentialNumberDataSourceElementName = "SequentialNumberDataSource";
        internal const string SequentialNumberDataSourceId = "{0914D4DB-BAEE-4488-A1ED-BC30E7A1F337}";
        private double _increment;
        /// <summary>
        /// False until the first row after construction or a reset. It decides whether
        /// GenerateNextRow emits Seed or steps on from Value.
        /// </summary>
        private bool _isInitialValueProcessed;
        private double _limit;
        private double _seed;
        private double _value;

        public SequentialNumberDataSource() : base(SequentialNumberDataSourceElementName, new Guid(SequentialNumberDataSourceId))
        {
            _seed = 1;
            _increment = 1;
            // This default equals int.MaxValue, the same fallback DetectLimit returns for any type
            // it does not list.
            _limit = 2147483647;

            // The base FromXElement skips incoming outputs whose name already exists, so a saved
            // Number output does not replace this one.
            Outputs.Add(
                new DefaultDataGeneratorOutput
                {
                    Name = "Number"
                });
        }

        public override string DisplayName
        {
            get
            {
                return Strings.SequentialNumberDataSource;
            }
        }

        public double Increment
        {
            get
            {
                return _increment;
            }

            set
            {
                // double.Epsilon is the smallest positive double, so this returns early only when
                // the new value equals the old one, and then no change event is raised.
                if (Math.Abs(value - _increment) < double.Epsilon)
                {
                    return;
                }

                _increment = value;
                RaisePropertyChanged(IncrementAttributeName);
            }
        }

        public double Limit
        {
            get
            {
                return _limit;
            }

            set
            {
                if (Math.Abs(value - _limit) < double.Epsilon)
                {
                    return;
                }

                _limit = value;
                RaisePropertyChanged(LimitAttributeName);
            }
        }

        public double Seed
        {
            get
            {
                return _seed;
            }

            set
            {
                if (Math.Abs(value - _seed) < double.Epsilon)
                {
                    return;
                }

                _seed = value;
                RaisePropertyChanged(SeedAttributeName);
            }
        }

        /// <summary>
        /// A new array is built on every read, so changing the result does not affect later reads.
        /// </summary>
        public static Type[] SupportedTypes
        {
            get
            {
                return new[]
                {
                    typeof(Int32), typeof(Int64),
                    typeof(Int16), typeof(Byte),
                    typeof(Single),
                    typeof(Double), typeof(Boolean),
                    typeof(AsciiString), typeof(String)
                };
            }
        }

        public double Value
        {
            get
            {
                return _value;
            }

            private set
            {
                if (Math.Abs(value - _value) < double.Epsilon)
                {
                    return;
                }

                _value = value;
                RaisePropertyChanged("Value");
            }
        }

        #region Methods

        public override void ClearGeneratedValues()
        {
            base.ClearGeneratedValues();
            _isInitialValueProcessed = false;
            // Value goes back to Seed at once. The cleared flag makes the next GenerateNextRow
            // emit Seed rather than Seed plus Increment.
            Value = Seed;
        }

        /// <summary>
        ///     Provides the ability to create a new instance of <see cref="IDataGenerator" />
        /// </summary>
        /// <returns>A new instance of <see cref="IDataGenerator" />.</returns>
        public override IDataGenerator CreateNewInstance()
        {
            return new SequentialNumberDataSource();
        }

        /// <summary>
        ///     Detects the limit for the specified type.
        /// </summary>
        /// <param name="dataType">Data type of the column.</param>
        /// <returns>The default limit for the data type.</returns>
        /// <exception cref="System.ArgumentNullException">dataType</exception>
        public static double DetectLimit(Type dataType)
        {
            //// Marked as public for testing.
            if (dataType == null)
            {
                throw new ArgumentNullException("dataType");
            }

            // Worked example: typeof(short) returns 32767, while typeof(int), typeof(string) or
            // any other unlisted type falls through to int.MaxValue.
            if (dataType == typeof(bool))
            {
                ////maximum value of 1         
                return 1;
            }

            if (dataType == typeof(byte))
            {
                ////maximum value of 255           
                return byte.MaxValue;
            }

            if (dataType == typeof(short))
            {
                ////maximum value of 32767         
                return short.MaxValue;
            }

            // long.MaxValue cannot be held exactly in a double, so the returned limit is rounded
            // up to 2^63.
            if (dataType == typeof(long))
            {
                ////maximum value of 9223372036854775807         
                return long.MaxValue;
            }

            if (dataType == typeof(float))
            {
                return float.MaxValue;
            }

            if (dataType == typeof(double))
            {
                return double.MaxValue;
            }

            ////maximum value of 2147483647
            return int.MaxValue;
        }

        /// <summary>
        /// The base runs first to check the element name and load Name and outputs. The numeric
        /// attributes are then applied through the setters, which raise change events.
        /// </summary>
        public override void FromXElement(XElement element)
        {
            //// Let the base implementation do whatever it needs to.
            base.FromXElement(element);

            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Values are read as doubles, matching how ToXElement writes them.
            element.ParseChildAttribute(SeedAttributeName, XAttributeParsers.Double(x => Seed = x));
            element.ParseChildAttribute(IncrementAttributeName, XAttributeParsers.Double(x => Increment = x));
            element.ParseChildAttribute(LimitAttributeName, XAttributeParsers.Double(x => Limit = x));
        }

        public override void GenerateNextRow()
        {
            // There is no early return on IsRowGenerated here, so every call moves the sequence
            // on.
            IsRowGenerated = true;

            if (!_isInitialValueProcessed)
            {
                Value = Seed;
                _isInitialValueProcessed = true;
            }
            else
            {
                try
                {
                    var next = Value + Increment;
                    if (Increment >= 0)
                    {
                        // Example with Seed 1, Increment 2 and Limit 6: rows are 1, 3 and 5, then
                        // 7 exceeds 6, so the next row is 1. An Increment of zero keeps repeating
                        // Seed.
                        Value = next > Limit ? Seed : next;
                    }
                    else
                    {
                        // A negative Increment makes Limit a floor. With Seed 10, Increment -3 and
                        // Limit 0 the rows are 10, 7, 4 and 1, then -2 drops below 0 and the value
                        // wraps to 10.
                        Value = next < Limit ? Seed : next;
                    }
                }
                catch (OverflowException)
                {
                    Value = Seed;
                }
            }

            Outputs.Each(x => x.SetGeneratedValue(Value));
        }

        public override GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs)
        {
            // implicitOutputs is ignored; the editor is built from the solution and this instance
            // only.
            return new SequentialNumberEditor(solution, this);
        }

        /// <summary>
        ///     Serializes this instance of <see cref="IXElementSerializable" /> to <see cref="XElement" />
        /// </summary>
        /// <returns>An instance of <see cref="XElement" />.</returns>
        public override XElement ToXElement()
        {
            // The base call throws when Name is blank. Otherwise it writes Name, Id and the
            // Outputs child, and the numeric attributes are then added to that same root element.
            var element = base.ToXElement();

            element.Add(Seed.ToXAttribute(SeedAttributeName));
            element.Add(Increment.ToXAttribute(IncrementAttributeName));
            element.Add(Limit.ToXAttribute(LimitAttributeName));

            return element;
        }

        #endregion Methods
    }
}
