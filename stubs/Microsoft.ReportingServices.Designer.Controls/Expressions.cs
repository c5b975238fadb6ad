// Stands in for the value types of the RDL object model (Microsoft.ReportingServices.RdlObjectModel):
// ReportExpression (a constant or an "=..." expression), ReportExpression<T> (a typed constant or an expression),
// ReportSize (a length such as "2.5in") and ReportColor (a colour name or "#rrggbb").
using System;
using System.Drawing;
using System.Globalization;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    /// <summary>An RDL value that is either a constant or an expression starting with "=".</summary>
    public struct ReportExpression : IEquatable<ReportExpression>
    {
        private readonly string value;

        public ReportExpression(string value)
        {
            this.value = value;
        }

        /// <summary>The text as written in the RDL.</summary>
        public string Value
        {
            get { return value ?? string.Empty; }
        }

        public bool IsExpression
        {
            get { return Value.StartsWith("=", StringComparison.Ordinal); }
        }

        public static ReportExpression Parse(string text)
        {
            return new ReportExpression(text);
        }

        public static implicit operator ReportExpression(string value)
        {
            return new ReportExpression(value);
        }

        public bool Equals(ReportExpression other)
        {
            return string.Equals(Value, other.Value, StringComparison.Ordinal);
        }

        public override bool Equals(object obj)
        {
            return obj is ReportExpression && Equals((ReportExpression)obj);
        }

        public override int GetHashCode()
        {
            return Value.GetHashCode();
        }

        public override string ToString()
        {
            return Value;
        }
    }

    /// <summary>An RDL value of type T, or an expression that yields one.</summary>
    public struct ReportExpression<T> : IEquatable<ReportExpression<T>> where T : struct
    {
        private readonly T value;
        private readonly string expression;

        public ReportExpression(T value)
        {
            this.value = value;
            expression = null;
        }

        private ReportExpression(string expression)
        {
            value = default(T);
            this.expression = expression;
        }

        public T Value
        {
            get { return value; }
        }

        /// <summary>True when the RDL holds an expression, or a text that is no T.</summary>
        public bool IsExpression
        {
            get { return expression != null; }
        }

        public string Expression
        {
            get { return expression; }
        }

        public static ReportExpression<T> Parse(string text)
        {
            if (text == null)
            {
                return default(ReportExpression<T>);
            }

            if (!text.StartsWith("=", StringComparison.Ordinal))
            {
                var parsed = RdlReader.Convert(text, typeof(T));
                if (parsed != null)
                {
                    return new ReportExpression<T>((T)parsed);
                }
            }

            return new ReportExpression<T>(text);
        }

        public static implicit operator ReportExpression<T>(T value)
        {
            return new ReportExpression<T>(value);
        }

        public bool Equals(ReportExpression<T> other)
        {
            return ToString() == other.ToString();
        }

        public override bool Equals(object obj)
        {
            return obj is ReportExpression<T> && Equals((ReportExpression<T>)obj);
        }

        public override int GetHashCode()
        {
            return ToString().GetHashCode();
        }

        public override string ToString()
        {
            return expression ?? Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>An RDL length: a number and a unit (in, cm, mm, pt, pc).</summary>
    public struct ReportSize : IEquatable<ReportSize>
    {
        private static readonly string[] Units = { "in", "in", "cm", "mm", "pt", "pc" };

        private readonly double value;
        private readonly SizeTypes type;

        public ReportSize(double value, SizeTypes type)
        {
            this.value = value;
            this.type = type;
        }

        public double Value
        {
            get { return value; }
        }

        public SizeTypes Type
        {
            get { return type; }
        }

        /// <summary>The length in inches.</summary>
        public double ToInches()
        {
            switch (type)
            {
                case SizeTypes.Cm: return value / 2.54;
                case SizeTypes.Mm: return value / 25.4;
                case SizeTypes.Point: return value / 72;
                case SizeTypes.Pica: return value / 6;
                default: return value;
            }
        }

        public static ReportSize Parse(string text)
        {
            text = (text ?? string.Empty).Trim();
            for (var i = 1; i < Units.Length; i++)
            {
                if (text.EndsWith(Units[i], StringComparison.OrdinalIgnoreCase))
                {
                    var number = text.Substring(0, text.Length - Units[i].Length).Trim();
                    return new ReportSize(double.Parse(number, NumberStyles.Float, CultureInfo.InvariantCulture), (SizeTypes)i);
                }
            }

            throw new FormatException("Not an RDL size: " + text);
        }

        public bool Equals(ReportSize other)
        {
            return Math.Abs(ToInches() - other.ToInches()) < 1e-9;
        }

        public override bool Equals(object obj)
        {
            return obj is ReportSize && Equals((ReportSize)obj);
        }

        public override int GetHashCode()
        {
            return ToInches().GetHashCode();
        }

        public override string ToString()
        {
            return value.ToString(CultureInfo.InvariantCulture) + Units[(int)type];
        }
    }

    /// <summary>An RDL colour: a name ("Red", "Transparent") or "#rrggbb" / "#aarrggbb".</summary>
    public struct ReportColor : IEquatable<ReportColor>
    {
        private readonly string text;

        public ReportColor(string text)
        {
            this.text = text;
        }

        public Color Color
        {
            get
            {
                if (string.IsNullOrEmpty(text))
                {
                    return Color.Empty;
                }

                if (text.StartsWith("#", StringComparison.Ordinal))
                {
                    var argb = int.Parse(text.Substring(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                    return Color.FromArgb(text.Length == 7 ? unchecked((int)0xFF000000) | argb : argb);
                }

                return Color.FromName(text);
            }
        }

        public static ReportColor Parse(string text)
        {
            return new ReportColor(text.Trim());
        }

        public bool Equals(ReportColor other)
        {
            return string.Equals(text, other.text, StringComparison.OrdinalIgnoreCase);
        }

        public override bool Equals(object obj)
        {
            return obj is ReportColor && Equals((ReportColor)obj);
        }

        public override int GetHashCode()
        {
            return (text ?? string.Empty).ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return text ?? string.Empty;
        }
    }
}
