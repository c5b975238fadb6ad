using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Resources;
using System.Resources.Tools;
using System.Text;
using App.TestGeneration;
using GarbeNix.LegiTest.CodeGeneration.Helper;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration
{
    /// <summary>
    /// The generation target that emits resource files and fully writable C# classes
    /// suitable for version control and refining by developers.
    /// </summary>
    public class ProjectGenerationTarget : GenerationTarget
    {
        private readonly string _outputPath;
        private const string ResourceFilename = "Resources.resx";

        /// <summary>
        /// Creates a new instance of the <see cref="ProjectGenerationTarget"/> class
        /// with the specified arguments.
        /// </summary>
        /// <param name="testDecorator">The decorator for test decorator.</param>
        /// <param name="assertEmitter">The assert emitter.</param>
        /// <param name="providerFactory">The provider factory.</param>
        /// <param name="outputPath">The output path.</param>
        public ProjectGenerationTarget(ITestDecorator testDecorator, IAssertEmitter assertEmitter, Func<CodeDomProvider> providerFactory, string outputPath) : base(testDecorator, assertEmitter, providerFactory)
        {
            if (string.IsNullOrWhiteSpace(outputPath))
            {
                throw new ArgumentNullException("outputPath");
            }
            _outputPath = outputPath;
        }

        /// <summary>
        /// Writes to the target.
        /// The provider specified by <see cref="GenerationTarget.GetCodeDomProvider"/>
        /// has been validated to be a valid provider.
        /// </summary>
        /// <param name="suite">The test suite.</param>
        /// <param name="typeExtractor">The type extractor for the current analysis context.</param>
        protected override void WriteTargetData(ITestSuiteContainer suite, TypeExtractor typeExtractor)
        {
            var codegenopt = new CodeGeneratorOptions
            {
                BlankLinesBetweenMembers = true,
                IndentString = "    ",
                BracingStyle = "C",
            };

            RunOnCodeDomProvider(provider =>
                                 {
                                     foreach (var ns in CompileUnit.Namespaces.OfType<CodeNamespace>())
                                     {
                                         suite.GenerationTarget.LogMessage(
                                             GenerationLogMessageLevel.Diagnostic,
                                             String.Format(
                                                 CultureInfo.InvariantCulture,
                                                 GenerationResources.ProjectGenerationTarget_Emitting_output_for_namespace___0_____,
                                                 ns.Name));

                                         foreach (var type in ns.Types.OfType<CodeTypeDeclaration>())
                                         {
                                             var filename = type.Name + '.' + provider.FileExtension;
                                             var fullpath = Path.Combine(_outputPath, filename);


                                             suite.GenerationTarget.LogMessage(
                                                 GenerationLogMessageLevel.Diagnostic,
                                                 String.Format(
                                                     CultureInfo.InvariantCulture,
                                                     GenerationResources.ProjectGenerationTarget_Emitting_output_for_class___0_____,
                                                     type.Name));

                                             GeneratedItems.Add(new GeneratedItem(fullpath, filename, GeneratedItemType.Code));

                                             // Generate the resource file - end of class generation
                                             if (String.Equals(type.Name, "Resources", StringComparison.OrdinalIgnoreCase))
                                             {
                                                 // Write the strongly typed resource class.
                                                 using (var writer = new StreamWriter(fullpath, false, Encoding.UTF8))
                                                 {
                                                     EmitClass(ns, type, provider, writer, codegenopt);
                                                 }
                                             }
                                             else
                                             {
                                                 var genFilename = type.Name + ".Generated." + provider.FileExtension;
                                                 var genFullpath = Path.Combine(_outputPath, genFilename);

                                                 GeneratedItems.Add(new GeneratedItem(genFullpath, genFilename, GeneratedItemType.Code));

                                                 using (var writer = new StreamWriter(genFullpath, false, Encoding.UTF8))
                                                 {
                                                     EmitClass(ns, type, provider, writer, codegenopt);
                                                 }

                                                 // Write the user file
                                                 if (!File.Exists(fullpath))
                                                 {
                                                     using (var writer = new StreamWriter(fullpath, false, Encoding.UTF8))
                                                     {
                                                         var userType = suite.GenerationTarget.CreateUserTestClass(type.Name);
                                                         EmitClass(ns, userType, provider, writer, codegenopt, true);
                                                     }
                                                 }
                                             }
                                         }
                                     }
                                 });
        }

        private static void EmitClass(CodeNamespace targetNamespace, CodeTypeDeclaration type, CodeDomProvider provider, TextWriter target, CodeGeneratorOptions codegenopt, bool isUserClass = false)
        {
            // This parameters can get stripped during code generation, so we need to track them when we collect the namespaces.
            var workingNamespace = new CodeNamespace(targetNamespace.Name);
            workingNamespace.Types.Add(type);
            Dictionary<string, string> typesAndFullNames;

            Dictionary<string, HashSet<string>> typesAndNamespaces;
            var usings = CollectUsings(workingNamespace, out typesAndFullNames, out typesAndNamespaces);
            var ambiguousTypesInUsings = new HashSet<string>(typesAndNamespaces
                .Where(x => x.Value.Count > 1 && typesAndFullNames.ContainsKey(x.Key)).Select(x => x.Key));

            var usingAliases = typesAndFullNames
                .Where(x => ambiguousTypesInUsings.Contains(x.Key))
                .ToList();

            using (var sw = new StringWriter(CultureInfo.InvariantCulture))
            {
                if (!isUserClass)
                {
                    workingNamespace.Comments.Add(new CodeCommentStatement("<auto-generated />"));
                }
                provider.GenerateCodeFromNamespace(workingNamespace, sw, codegenopt);

                var sb = new StringBuilder();
                WriteOutput(sw.ToString(), sb, usings, usingAliases);

                target.Write(sb.ToString());
            }
        }

        static void WriteOutput(string emittable, StringBuilder output, HashSet<string> usings, List<KeyValuePair<string, string>> ambiguousTypeFullNames)
        {
            bool usingAliasesWritten = false;
            bool lastLineIsUsing = false;
            var longUsingsFirst = usings.OrderByDescending(x => x.Length).ToList();
            string pendingLines = null;

            foreach (var inputLine in emittable.Split(new[] { Environment.NewLine }, StringSplitOptions.None))
            {
                var tempInputLine = pendingLines == null ? inputLine : pendingLines + Environment.NewLine + inputLine;

                if (!usingAliasesWritten)
                {
                    // usings appear in the first block
                    var trimmedInputLine = tempInputLine.TrimStart();
                    var isUsingLine = trimmedInputLine.StartsWith("using", StringComparison.Ordinal)
                                      || trimmedInputLine.StartsWith("Imports",
                                                                     StringComparison.OrdinalIgnoreCase);

                    lastLineIsUsing |= isUsingLine;
                    if (!isUsingLine && lastLineIsUsing)
                    {
                        usingAliasesWritten = true;

                        // using alias' need to be written immediately after using blocks.
                        foreach (var guidAndType in ambiguousTypeFullNames)
                        {
                            output.AppendLine(String.Format(
                                CultureInfo.InvariantCulture,
                                "    using {0} = {1};",
                                guidAndType.Key,
                                guidAndType.Value));
                        }
                    }
                }

                if (usingAliasesWritten)
                {
                    // Outside of string literals, strip the imported namespace prefixes and redundant syntax.
                    var replaced = ReplaceKeywords(tempInputLine, code => SimplifyDeclaration(code, longUsingsFirst));
                    if (replaced == null)
                    {
                        // string literal continues on the next line
                        pendingLines = tempInputLine;
                        continue;
                    }
                    pendingLines = null;
                    tempInputLine = replaced;
                }

                output.AppendLine(tempInputLine);
            }

            if (pendingLines != null)
            {
                output.AppendLine(pendingLines);
            }
        }

        private static string SimplifyDeclaration(string code, List<string> longUsingsFirst)
        {
            var simplified = longUsingsFirst.Aggregate(code, (current, ns) => current.Replace(ns + ".", string.Empty));

            if (simplified.TrimStart().StartsWith("[", StringComparison.Ordinal))
            {
                simplified = simplified.Replace("Attribute()]", "]").Replace("Attribute(", "(");
            }

            if (simplified.TrimStart().StartsWith("<", StringComparison.Ordinal))
            {
                simplified = simplified.Replace("Attribute()>", ">").Replace("Attribute(", "(");
            }

            if (simplified.Trim().Equals("catch (Exception )", StringComparison.Ordinal))
            {
                simplified = simplified.Replace(" (Exception )", string.Empty);
            }

            return simplified.Replace("global::", string.Empty).Replace("this.", string.Empty);
        }

        private static HashSet<string> CollectUsings(CodeNamespace workingNamespace, out Dictionary<string, string> typesAndFullNames, out Dictionary<string, HashSet<string>> typesAndNamespaces)
        {
            var te = new TypeExtractor();

            te.CollectFrom(workingNamespace);

            var usings = new HashSet<string>();

            typesAndFullNames = new Dictionary<string, string>();
            typesAndNamespaces = new Dictionary<string, HashSet<string>>();
            foreach (var t in te.Types)
            {
                var start = t.FullName.Length - (t.Name.Length + 1);

                if (start > 0)
                {
                    var ns = t.Namespace;

                    if (usings.Add(ns))
                    {
                        // build up the listing of ambiguous types
                        foreach (var type in t.Assembly.GetTypes().Where(x => x.Namespace == ns))
                        {
                            HashSet<string> nses;
                            if (!typesAndNamespaces.TryGetValue(type.Name, out nses))
                            {
                                nses = new HashSet<string>();
                                typesAndNamespaces[type.Name] = nses;
                            }

                            nses.Add(t.Namespace);
                        }
                    }

                    typesAndFullNames[t.Name] = t.FullName;

                    var addedAlias = usings.Add("Global." + ns);

                    workingNamespace.Imports.Add(new CodeNamespaceImport(ns));
                }
            }
            return usings;
        }
        private static string ReplaceKeywords(string c, Func<string, string> f)
        {
            bool inString = false;
            bool verbatim = false;

            var sa = new StringBuilder();
            var sb = new StringBuilder();
            var args = new List<object>();

            for (var i = 0; i < c.Length; ++i)
            {
                var current = c[i];
                var next = i < c.Length - 1 ? c[i + 1] : '\0';

                if (!inString)
                {
                    if (current == '\"')
                    {
                        inString = true;
                        verbatim = false;
                        sb.Length = 0;
                        sb.Append('\"');
                        sa.Append("{" + args.Count + "}");
                    }
                    else if (current == '@' && next == '\"')
                    {
                        inString = true;
                        verbatim = true;
                        sb.Length = 0;
                        ++i;
                        sb.Append('@'); // need to copy the @ over
                        sb.Append('\"');
                        sa.Append("{" + args.Count + "}");
                    }
                    else if (current == '{')
                    {
                        sa.Append("{{");
                    }
                    else if (current == '}')
                    {
                        sa.Append("}}");
                    }
                    else
                    {
                        sa.Append(current);
                    }
                }
                else
                {
                    switch (current)
                    {
                        case '\"':
                            sb.Append('\"');
                            if (verbatim && next == '\"')
                            {
                                // escaped quote in verbatim string
                                ++i;
                                sb.Append('\"'); // need to copy the 2nd " over so it's in the right spot during replaces.
                            }
                            else
                            {
                                inString = false;
                                args.Add(sb.ToString());
                            }
                            break;

                        case '\\':
                            switch (next)
                            {
                                case '\"':
                                    ++i;
                                    sb.Append('\\'); // need to copy the 2nd \ over so it's in the right spot during replaces.
                                    sb.Append('\"');
                                    break;

                                case '\\':
                                    ++i;
                                    sb.Append('\\'); // need to copy the 2nd \ over so it's in the right spot during replaces.
                                    sb.Append('\\');
                                    break;

                                default:
                                    sb.Append('\\');
                                    break;
                            }
                            break;

                        default:
                            sb.Append(current);
                            break;
                    }
                }
            }

            if (inString)
            {
                return null;
            }

            var append = f(sa.ToString());

            return string.Format(CultureInfo.InvariantCulture, append, args.ToArray());
        }
        /// <summary>
        /// Creates the resource writer that writes to a file named Resources.resx stored in
        /// <see cref="_outputPath"/>.
        /// </summary>
        /// <param name="namespaceName">Not used.</param>
        /// <returns>An instance of <see cref="IResourceWriter"/>.</returns>
        protected override IResourceWriter CreateResourceWriter(string namespaceName)
        {
            var resourceFile = Path.Combine(_outputPath, ResourceFilename);

            GeneratedItems.Add(new GeneratedItem(resourceFile, ResourceFilename, GeneratedItemType.Code));

            return new ResXResourceWriter(resourceFile);
        }

        /// <summary>
        /// Resource contents are stored on disk separately as *.resx files which can be embedded in
        /// test assemblies.
        /// </summary>
        /// <param name="namespaceName">Namespace to use as the root namespace for the Resources namespace.</param>
        /// <param name="provider">The CodeDomProvider to generate code.</param>
        /// <returns>An emittable CodeCompileUnit containing the generated resources controls.</returns>
        protected override CodeCompileUnit PostProcessResources(string namespaceName, CodeDomProvider provider)
        {
            string[] _unused;
            return StronglyTypedResourceBuilder.Create(Path.Combine(_outputPath, ResourceFilename),
                                                       "Resources",
                                                       namespaceName,
                                                       provider,
                                                       true,
                                                       out _unused);
        }
    }
}
