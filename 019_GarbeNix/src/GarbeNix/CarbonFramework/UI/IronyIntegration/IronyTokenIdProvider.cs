namespace GarbeNix.CarbonFramework.UI.IronyIntegration
{
    using global::Irony.Parsing;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using ActiproSoftware.Text;
    using ActiproSoftware.Text.Lexing;

    /// <summary>
    /// Maps grammar terminal names to dense integer ids starting at 0, in terminal order.
    /// </summary>
    public class IronyTokenIdProvider : ITokenIdProvider
    {
        private readonly string[] _idToNameMap;
        private readonly Dictionary<string, int> _keys = new Dictionary<string, int>();

        public IronyTokenIdProvider(LanguageData data)
        {
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            List<string> values = new List<string>();
            int counter = 0;

            foreach (Terminal t in data.GrammarData.Terminals)
            {
                // When several terminals share a name, the first one keeps its id and the rest are
                // skipped, so ids stay unique and contiguous.
                if (!this._keys.ContainsKey(t.Name))
                {
                    this._keys[t.Name] = counter;
                    values.Add(t.Name);
                    counter++;
                }
            }
            // "Unknown" is placed one past the last terminal. With 5 distinct names, ids run 0–4
            // and "Unknown" sits at index 5.
            values.Add("Unknown");
            this._idToNameMap = values.ToArray();
            MinId = 0;
            // MaxId covers only the terminals, not "Unknown". With no terminals it is -1.
            MaxId = counter - 1;
        }

        public int GetId(string name)
        {
            int id;

            // Unknown names fall back to MaxId, which is the last real terminal and not the
            // "Unknown" entry.
            return (this._keys.TryGetValue(name, out id)) ? id : this.MaxId;
        }

        #region ITokenIdProvider Members
        /// <summary>
        /// Gets the maximum ID.
        /// </summary>
        public int MaxId { get; private set; }

        /// <summary>
        /// Gets the minimum ID.
        /// </summary>
        public int MinId { get; private set; }

        /// <summary>
        /// Gets a value indicating whether contains the specified ID.
        /// </summary>
        /// <param name="id">The ID to check.</param>
        public bool ContainsId(int id)
        {
            // This range includes the "Unknown" slot, so it is one wider than MinId to MaxId.
            return ((id >= 0) && (id < this._idToNameMap.Length));
        }

        /// <summary>
        /// Gets a description of the specified ID.
        /// </summary>
        /// <param name="id">The ID for which to retrieve a description.</param>
        public string GetDescription(int id)
        {
            // An id outside the array, such as the document-end id -1, throws here.
            return this._idToNameMap[id];
        }

        /// <summary>
        /// Gets a unique string key for the specified ID.
        /// </summary>
        /// <param name="id">The ID for which to retrieve a string key.</param>
        public string GetKey(int id)
        {
            return this._idToNameMap[id];
        }

        #endregion ## ITokenIdProvider Members ##
    }
}
