// Stand-in for the NetCase casing library: converts URL-encoded Text_In to Text_Out in the style asked
// (Name, Address, Title, Sentence, User), with the options its callers set. The optional reference file
// holds one word a line in the casing to keep (e.g. "McDonald", "IBM") and "wrong=right" corrections.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace NetCase
{
    public class NetCase
    {
        private static readonly HashSet<string> SmallTitleWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            { "a", "an", "the", "and", "but", "or", "nor", "of", "in", "on", "at", "to", "for", "by", "with", "from", "as" };
        private static readonly HashSet<string> UpperAddressWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            { "NE", "NW", "SE", "SW", "PO", "RR", "HC", "APO", "FPO", "DPO" };
        private static readonly Regex RomanNumeral = new Regex("^(?=[MDCLXVI])M*(C[MD]|D?C{0,3})(X[CL]|L?X{0,3})(I[XV]|V?I{0,3})$", RegexOptions.IgnoreCase);
        private static readonly Regex Ordinal = new Regex("^[0-9]+(st|nd|rd|th)$", RegexOptions.IgnoreCase);

        private string _loadedReference;
        private readonly Dictionary<string, string> _exceptions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string> _corrections = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>The library's own licence fields; the stand-in keeps them and needs none.</summary>
        public string Static_Key_Name { get; set; }
        public string Static_Key { get; set; }

        public string Reference_File_Path { get; set; }
        public string Text_Style { get; set; } = "Name";
        public bool Convert_Irish_Surnames { get; set; }
        public bool Convert_Irish_Surnames2 { get; set; }
        public bool Convert_Irish_Surnames3 { get; set; }
        public bool Convert_Irish_Surnames4 { get; set; }
        public bool Typographic_Apostrophe { get; set; }
        public bool Correct_Common_Misspell { get; set; }
        public bool Alphanumeric_Upper { get; set; }
        public bool No_Vowels_Upper { get; set; }
        public bool Ignore_Mixed_Case { get; set; }

        /// <summary>URL-encoded input text.</summary>
        public string Text_In { get; set; }

        /// <summary>URL-encoded result of the last Convert.</summary>
        public string Text_Out { get; private set; } = string.Empty;

        /// <summary>Empty when the last Convert succeeded.</summary>
        public string Return_Code { get; private set; } = string.Empty;

        public void Convert()
        {
            Return_Code = string.Empty;
            LoadReference();
            string text = HttpUtility.UrlDecode(Text_In ?? string.Empty);
            string style = (Text_Style ?? "Name").Trim().ToLowerInvariant();
            string result = style == "sentence" ? SentenceCase(text) : WordCase(text, style);
            if (Typographic_Apostrophe)
                result = result.Replace('\'', '\u2019');
            Text_Out = HttpUtility.UrlEncode(result);
        }

        private void LoadReference()
        {
            if (string.Equals(_loadedReference, Reference_File_Path, StringComparison.Ordinal))
                return;
            _loadedReference = Reference_File_Path;
            _exceptions.Clear();
            _corrections.Clear();
            if (string.IsNullOrEmpty(Reference_File_Path) || !File.Exists(Reference_File_Path))
                return;
            foreach (string raw in File.ReadAllLines(Reference_File_Path))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#", StringComparison.Ordinal))
                    continue;
                int eq = line.IndexOf('=');
                if (eq > 0)
                    _corrections[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
                else
                    _exceptions[line] = line;
            }
        }

        private string SentenceCase(string text)
        {
            var sb = new StringBuilder(text.Length);
            bool startOfSentence = true;
            foreach (Match token in Regex.Matches(text, @"[\p{L}\p{N}']+|[^\p{L}\p{N}']+"))
            {
                string word = token.Value;
                if (!char.IsLetterOrDigit(word[0]) && word[0] != '\'')
                {
                    sb.Append(word);
                    if (word.IndexOfAny(new[] { '.', '!', '?' }) >= 0)
                        startOfSentence = true;
                    continue;
                }
                word = Correct(word);
                string cased;
                if (_exceptions.TryGetValue(word, out string kept))
                    cased = kept;
                else if (KeepAsIs(word, out string special))
                    cased = special;
                else
                    cased = startOfSentence ? Capitalize(word.ToLowerInvariant()) : word.ToLowerInvariant();
                if (word.Equals("i", StringComparison.OrdinalIgnoreCase))
                    cased = "I";
                sb.Append(cased);
                startOfSentence = false;
            }
            return sb.ToString();
        }

        private string WordCase(string text, string style)
        {
            var tokens = Regex.Matches(text, @"[\p{L}\p{N}']+|[^\p{L}\p{N}']+").Cast<Match>().Select(m => m.Value).ToList();
            int lastWord = tokens.FindLastIndex(t => char.IsLetterOrDigit(t[0]));
            int firstWord = tokens.FindIndex(t => char.IsLetterOrDigit(t[0]));
            var sb = new StringBuilder(text.Length);
            for (int i = 0; i < tokens.Count; i++)
            {
                string word = tokens[i];
                if (!char.IsLetterOrDigit(word[0]) && word[0] != '\'')
                {
                    sb.Append(word);
                    continue;
                }
                word = Correct(word);
                bool afterHyphen = i > 0 && tokens[i - 1] == "-";
                if (_exceptions.TryGetValue(word, out string kept))
                    sb.Append(kept);
                else if (KeepAsIs(word, out string special))
                    sb.Append(special);
                else if (style == "title" && i != firstWord && i != lastWord && !afterHyphen && SmallTitleWords.Contains(word))
                    sb.Append(word.ToLowerInvariant());
                else if (style == "address" && UpperAddressWords.Contains(word))
                    sb.Append(word.ToUpperInvariant());
                else if (style == "address" && Ordinal.IsMatch(word))
                    sb.Append(word.ToLowerInvariant());
                else if ((style == "name" || style == "user") && RomanNumeral.IsMatch(word) && word.Length > 1 && i != firstWord)
                    sb.Append(word.ToUpperInvariant());
                else
                    sb.Append(style == "name" || style == "user" ? NameWord(word) : Capitalize(word.ToLowerInvariant()));
            }
            return sb.ToString();
        }

        private string Correct(string word) =>
            Correct_Common_Misspell && _corrections.TryGetValue(word, out string right) ? right : word;

        /// <summary>Words that the options keep in their own casing or put in capitals.</summary>
        private bool KeepAsIs(string word, out string result)
        {
            result = word;
            bool hasLetter = word.Any(char.IsLetter);
            if (Ignore_Mixed_Case && word.Skip(1).Any(char.IsUpper) && word.Any(char.IsLower))
                return true;
            if (Alphanumeric_Upper && hasLetter && word.Any(char.IsDigit) && !Ordinal.IsMatch(word))
            {
                result = word.ToUpperInvariant();
                return true;
            }
            if (No_Vowels_Upper && word.Length > 1 && word.All(char.IsLetter) && !word.Any(c => "aeiouyAEIOUY".IndexOf(c) >= 0))
            {
                result = word.ToUpperInvariant();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Capitalises a name word, after an apostrophe too (O'Brien); Irish prefixes by option:
        /// 1 = Mc, 2 = Mac (names longer than five letters), 3 = Fitz, 4 = Mac (any longer name).
        /// </summary>
        private string NameWord(string word)
        {
            string lower = word.ToLowerInvariant();
            string result = string.Join("'", lower.Split('\'').Select(Capitalize));
            if (Convert_Irish_Surnames && lower.StartsWith("mc", StringComparison.Ordinal) && lower.Length > 2)
                return "Mc" + Capitalize(lower.Substring(2));
            if (Convert_Irish_Surnames2 && lower.StartsWith("mac", StringComparison.Ordinal) && lower.Length > 5)
                return "Mac" + Capitalize(lower.Substring(3));
            if (Convert_Irish_Surnames3 && lower.StartsWith("fitz", StringComparison.Ordinal) && lower.Length > 4)
                return "Fitz" + Capitalize(lower.Substring(4));
            if (Convert_Irish_Surnames4 && lower.StartsWith("mac", StringComparison.Ordinal) && lower.Length > 3)
                return "Mac" + Capitalize(lower.Substring(3));
            return result;
        }

        private static string Capitalize(string word) =>
            word.Length == 0 ? word : char.ToUpper(word[0], CultureInfo.InvariantCulture) + word.Substring(1);
    }
}
