/*
 * Maps grammar terminal names to consecutive integer token IDs and back. The constructor numbers
 * terminals in enumeration order and skips duplicate names, so the first occurrence of a name
 * keeps its ID. It then appends "Unknown" after the last terminal.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using Irony.Parsing;
using Irony.Parsing;
using Irony.Parsing;
using Irony.Parsing;

namespace GarbeNix.LegiTest.Core.IronyIntegration {
    public class IronyTokenIdProvider : ITokenIdProvider {
        private readonly string[] _terms;
        private readonly Dictionary<string, int> _keys = new Dictionary<string, int>();

        public IronyTokenIdProvider(LanguageData data) {
            if (data == null)
                throw new ArgumentNullException("data");

            var terms = new List<String>();
            var count = 0;
            foreach (Terminal terminal in data.GrammarData.Terminals) {
                if (!this._keys.ContainsKey(terminal.Name)) {
                    this._keys[terminal.Name] = count;
                    terms.Add(terminal.Name);
                    count++;
                }
            }

            terms.Add("Unknown");
            this._terms = terms.ToArray();

            this.MinId = 0;
            // With three distinct terminals, the IDs are 0–2 and MaxId is 2, while "Unknown" sits
            // at index 3. With no terminals, MaxId is -1.
            this.MaxId = count - 1;
        }

        public int GetId(string name) {
            int id;
            // A missing name returns MaxId; with three terminals, that is 2.
            if (!this._keys.TryGetValue(name, out id)) {
                return this.MaxId;
            }
            return id;
        }

        /// <summary>
        /// Accepts 1 up to the array length minus one; with three terminals, that is 1 through 3.
        /// </summary>
        public bool ContainsId(int id) {
            return id > 0 && id < this._terms.Length;
        }

        /// <summary>
        /// Indexes the array directly, so an ID outside 0 to the array length minus one throws
        /// IndexOutOfRangeException.
        /// </summary>
        public string GetDescription(int id) {
            return this._terms[id];
        }

        public string GetKey(int id) {
            return this._terms[id];
        }

        public int MaxId {get;}

        public int MinId {get;}
    }
}
