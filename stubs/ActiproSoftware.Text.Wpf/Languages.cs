// Stand-in for Actipro's syntax language and classification types (ActiproSoftware.Text: ISyntaxLanguage,
// IClassificationType; ActiproSoftware.Text.Implementation: SyntaxLanguage, ClassificationType,
// SyntaxLanguageDefinitionSerializer): a language is a keyed set of services (lexer, parser, taggers...).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Parsing;

namespace ActiproSoftware.Text
{
    public interface ISyntaxLanguage
    {
        string Key { get; }
        T GetService<T>();
        IEnumerable<T> GetServices<T>() where T : class;
        void RegisterService<T>(T service) where T : class;
        void UnregisterService<T>() where T : class;
    }

    public interface IClassificationType
    {
        string Key { get; }
        string Description { get; }
    }
}

namespace ActiproSoftware.Text.Implementation
{
    public class SyntaxLanguage : ISyntaxLanguage
    {
        private readonly List<KeyValuePair<Type, object>> _services = new List<KeyValuePair<Type, object>>();

        public SyntaxLanguage(string key)
        {
            Key = key;
        }

        public string Key { get; private set; }

        public T GetService<T>()
        {
            for (int i = _services.Count - 1; i >= 0; i--)
            {
                var value = _services[i].Value;
                if (value is T && (_services[i].Key == typeof(T) || typeof(T).IsAssignableFrom(_services[i].Key))) return (T)value;
            }
            return default(T);
        }

        public IEnumerable<T> GetServices<T>() where T : class
        {
            return _services.Select(s => s.Value).OfType<T>().Distinct().ToList();
        }

        public void RegisterService<T>(T service) where T : class
        {
            if (service == null) throw new ArgumentNullException("service");
            _services.RemoveAll(s => s.Key == typeof(T));
            _services.Add(new KeyValuePair<Type, object>(typeof(T), service));
        }

        public void UnregisterService<T>() where T : class
        {
            _services.RemoveAll(s => s.Key == typeof(T));
        }

        public void RegisterLexer(ILexer lexer)
        {
            RegisterService<ILexer>(lexer);
        }

        public void RegisterParser(IParser parser)
        {
            RegisterService<IParser>(parser);
        }

        public void RegisterWordBreakFinder(Analysis.IWordBreakFinder wordBreakFinder)
        {
            RegisterService<Analysis.IWordBreakFinder>(wordBreakFinder);
        }

        public void RegisterStructureMatcher(Analysis.IStructureMatcher structureMatcher)
        {
            RegisterService<Analysis.IStructureMatcher>(structureMatcher);
        }

        public override string ToString()
        {
            return Key;
        }
    }

    public class ClassificationType : IClassificationType
    {
        public ClassificationType(string key)
            : this(key, key)
        {
        }

        public ClassificationType(string key, string description)
        {
            if (key == null) throw new ArgumentNullException("key");
            Key = key;
            Description = description;
        }

        public string Key { get; private set; }
        public string Description { get; private set; }

        public override string ToString()
        {
            return Key;
        }
    }

    /// <summary>Loads a language definition (.langdef XML); the language takes the definition's Key.</summary>
    public class SyntaxLanguageDefinitionSerializer
    {
        public ISyntaxLanguage LoadFromStream(Stream stream)
        {
            if (stream == null) throw new ArgumentNullException("stream");
            var root = XDocument.Load(stream).Root;
            var key = root == null ? null : (string)root.Attribute("Key");
            return new SyntaxLanguage(string.IsNullOrEmpty(key) ? "Language" : key);
        }

        public ISyntaxLanguage LoadFromFile(string path)
        {
            using (var stream = File.OpenRead(path)) return LoadFromStream(stream);
        }
    }
}
