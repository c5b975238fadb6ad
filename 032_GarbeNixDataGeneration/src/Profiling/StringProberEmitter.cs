/*
 * Profiles string columns by feeding each string's length to an integer distribution prober and
 * each character to a frequency histogram. It then generates strings whose length comes from the
 * length prober's emitter and whose characters are picked from the histogram. Generate needs
 * PrepareEmitter to have run first, since it uses the length emitter and builder created there.
 * Both the length prober and the histogram are written as child elements and read back from them.
 */
namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using System.Text;
	using System.Diagnostics.CodeAnalysis;
	using System.Xml.Linq;
	using Contracts;
	using System.Linq;
	using Factories;

	internal class StringProberEmitter : ProberEmitter<string>
	{
		public const string ProberName = "String";
		private const string LengthProberElementName = "LengthProber";

		private readonly IntegerDistributionProber _lengthProber;
		/// <summary>
		/// Characters are stored as one-character strings and parsed back from the first character
		/// of the stored text.
		/// </summary>
		private readonly Histogram<char> _characterHistogram
			= new Histogram<char>(x => x.ToString(), s => s[0]);

		private IEmitter<int> _lengthEmitter;
		private StringBuilder _builder;

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode",
			Justification = "False positive.")]
		public static IProberFactory Factory
		{
			get { return new ProberFactory(() => new StringProberEmitter(), UniqueTypeId, ProberName, ProberDataType); }
		}

		public static Guid UniqueTypeId
		{
			get { return new Guid("52BEE016-AA9C-436A-9FA8-C10E1F19B817"); }
		}

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode",
			Justification = "False positive.")]
		public static Type ProberDataType
		{
			get { return typeof(string); }
		}

		public StringProberEmitter()
			: base(UniqueTypeId, ProberName)
		{
			_lengthProber = new IntegerDistributionProber();
		}

		protected override void PrepareEmitter()
		{
			base.PrepareEmitter();

			_lengthEmitter = _lengthProber.CreateTypedEmitter();
			_builder = new StringBuilder();
		}

		protected override bool Probe(string value)
		{
			if (value == null)
			{
				throw new ArgumentNullException("value");
			}

			// Gather lengths.
			_lengthProber.ProbeTypedValue(value.Length);
			// Each occurrence adds one count, so "aab" adds 2 to 'a' and 1 to 'b', alongside a
			// recorded length of 3.
			foreach (var character in value)
			{
				_characterHistogram.Add(character, 1);
			}

			// Always true, so this prober is never dropped from its set because of a value it saw.
			return true;
		}

		protected override void ApplyAttributeValues(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			// The length prober's XML is wrapped in a LengthProber element so
			// CollectAttributeValues can find it by name.
			element.Add(new XElement(LengthProberElementName, _lengthProber.ToXElement()));
			element.Add(_characterHistogram.ToXElement());
		}

		protected override void CollectAttributeValues(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			var xLengthProber = element.Elements(LengthProberElementName).FirstOrDefault();
			if (xLengthProber != null)
			{
				// Reads the wrapper's first child, matching the single element written in
				// ApplyAttributeValues; a missing element leaves the current state as it is.
				var xStuffKnownLength = xLengthProber.Elements().FirstOrDefault();
				if (xStuffKnownLength != null)
				{
					_lengthProber.FromXElement(xStuffKnownLength);
				}
			}

			var xChars = element.Elements("Histogram").FirstOrDefault();
			if (xChars != null)
			{
				_characterHistogram.FromXElement(xChars);
			}
		}

		public override string Generate()
		{
			// Clears the reused builder; a drawn length of zero or less skips the loop and returns
			// an empty string.
			_builder.Length = 0;
			var length = _lengthEmitter.Generate();
			for (var i = 0; i < length; ++i)
			{
				_builder.Append(_characterHistogram.PickItem(Gaussian.Random));
			}

			return _builder.ToString();
		}
	} // StringProberEmitter
} // GarbeNix.DataGeneration.Profiling
