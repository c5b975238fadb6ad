/*
 * Emits C# source for a static class TestAssemblyInformation in the given namespace, exposing the
 * total test count and a per-suite count dictionary keyed by suite GUID. The numbers are written
 * as literals, so the generated code needs no suite loading at run time.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Microsoft.CSharp;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Produces code for static initialization of test asset counts, so all elements can be known without tree walking.
    /// </summary>
    internal static class TestAssemblyInformationGenerator
    {
        public static string Generate(
            IDictionary<Guid, int> testSuiteDictionary,
            string @namespace)
        {
            if (testSuiteDictionary == null)
            {
                throw new ArgumentNullException("testSuiteDictionary");
            }
            if (string.IsNullOrWhiteSpace(@namespace))
            {
                throw new ArgumentNullException("namespace");
            }

            StringBuilder sb = new StringBuilder();
            sb.AppendLine("using System;");
            sb.AppendLine("using System.Collections.Generic;");
            sb.AppendLine();
            // CreateEscapedIdentifier only prefixes a reserved keyword with @, so an ordinary
            // dotted namespace passes through unchanged.
            sb.AppendLine("namespace " + new CSharpCodeProvider().CreateEscapedIdentifier(@namespace));
            sb.AppendLine("{");
            sb.AppendLine("    public static class TestAssemblyInformation");
            sb.AppendLine("    {");
            // The total is the sum of all suite counts, e.g. counts 3 and 4 give a body returning
            // 7, and an empty dictionary gives 0 and an empty initializer; invariant culture keeps
            // the digits free of group separators.
            sb.AppendLine("        public static int AssemblyTestCount { get { return " + testSuiteDictionary.Sum(x => x.Value).ToString(CultureInfo.InvariantCulture) + "; } }");
            sb.AppendLine("    ");
            sb.AppendLine("        public static IDictionary<Guid, int> SuiteTestCounts");
            sb.AppendLine("        {");
            sb.AppendLine("            get");
            sb.AppendLine("            {");
            sb.AppendLine("                return new Dictionary<Guid, int>");
            sb.AppendLine("                {");

            foreach (KeyValuePair<Guid, int> pair in testSuiteDictionary)
            {
                // The "B" format writes the GUID in braces, which the Guid string constructor
                // accepts; the generated getter builds a new dictionary on each call.
                sb.AppendLine("                    { new Guid(\"" + pair.Key.ToString("B", CultureInfo.InvariantCulture) + "\"), " + pair.Value.ToString(CultureInfo.InvariantCulture) + " },");
            }

            sb.AppendLine("                };");
            sb.AppendLine("            }");
            sb.AppendLine("        }");
            sb.AppendLine("    }");
            sb.AppendLine("}");

            return sb.ToString();
        }
    }
}
