/*
 * Process-wide holder for the built-in code completion and function parameter acceleration
 * dictionaries, read from XML embedded in this assembly. Each reload first swaps in an empty
 * dictionary and clears its loaded flag under the lock. It then parses on a background task and
 * publishes the result. Readers right after construction or a reload therefore get an empty but
 * usable dictionary until the matching flag turns true.
 */
using System.IO;
using System.Reflection;
using System.Threading.Tasks;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public sealed class DictionaryStore
    {
        private static readonly object LockObject = new object();

        public static DictionaryStore Instance
        {
            get
            {
                // The single instance comes from the static initializer, so this lock only lines
                // up reads of it with the reload methods.
                lock (LockObject)
                {
                    return InstanceStore;
                }
            }
        }

        private static readonly DictionaryStore InstanceStore = new DictionaryStore();

        private DictionaryStore()
        {
            ReloadCodeCompletionDictionary();
            ReloadFunctionParameterAccelerationDictionary();
        }

        public CodeCompletionDictionary CompletionDictionary { get; private set; }
        public FunctionParameterAccelerationDictionary ParameterAccelerationDictionary { get; private set; }

        public bool CompletionDictionaryLoaded { get; private set; }
        public bool ParameterAccelerationDictionaryLoaded { get; private set; }

        public void ReloadCodeCompletionDictionary()
        {
            lock (LockObject)
            {
                CompletionDictionary = new CodeCompletionDictionary();
                CompletionDictionaryLoaded = false;
            }

            // Parsing runs off the caller's thread, and the flag is set only after the parsed
            // dictionary has been assigned. A missing or empty resource still ends with the flag
            // true and the empty dictionary kept. An exception during parsing leaves the flag
            // false.
            Task.Factory.StartNew(() =>
            {
                var ccdXml = BuiltInCodeCompletionDictionary;

                if (!string.IsNullOrEmpty(ccdXml))
                {
                    var ccd = CodeCompletionDictionary.ReadFromXml(ccdXml);
                    lock (LockObject)
                    {
                        CompletionDictionary = ccd;
                    }
                }

                CompletionDictionaryLoaded = true;
            });
        }

        private static string BuiltInCodeCompletionDictionary => GetSourceFileContent("CodeCompletion.xml");

        private static string BuiltInFunctionParameterAccelerationDictionary => GetSourceFileContent("FunctionParameterAcceleration.xml");

        /// <summary>
        /// The resource name is the type's namespace plus the file name, for example
        /// GarbeNix.SqlEditor.IntelliPrompt.Completion.CodeCompletion.xml. A missing resource gives
        /// null rather than an exception.
        /// </summary>
        private static string GetSourceFileContent(string sourceFile)
        {
            var type = typeof(DictionaryStore);

            using (var stream = type.Assembly.GetManifestResourceStream(type.Namespace + "." + sourceFile))
            {
                return stream != null ? new StreamReader(stream).ReadToEnd() : null;
            }
        }

        public void ReloadFunctionParameterAccelerationDictionary()
        {
            lock (LockObject)
            {
                ParameterAccelerationDictionary = new FunctionParameterAccelerationDictionary();
                ParameterAccelerationDictionaryLoaded = false;
            }

            Task.Factory.StartNew(() =>
            {
                var fpadXml = BuiltInFunctionParameterAccelerationDictionary;

                if (!string.IsNullOrEmpty(fpadXml))
                {
                    var fpad = FunctionParameterAccelerationDictionary.ReadFromXml(fpadXml);
                    // The lookup index is built before publishing, so GetAccelerationEntityFor
                    // works as soon as the new dictionary becomes visible.
                    fpad.InitializeDictionary();

                    lock (LockObject)
                    {
                        ParameterAccelerationDictionary = fpad;
                    }
                }
                ParameterAccelerationDictionaryLoaded = true;
            });
        }
    }
}
