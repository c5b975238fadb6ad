using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text.Lexing;
using GarbeNix.Common.Sql.Parsing;

namespace GarbeNix.SqlEditor.Tokenization
{
    /// <summary>
    /// Represents an IIdProvider for the TSQL language.
    /// </summary>
    internal class SqlTokenIdProvider : ITokenIdProvider
    {
        public SqlTokenIdProvider()
        {
            // Descriptions are keyed by the id cast to byte, the same key GetDescription and
            // GetKey look up.
            foreach (var id in Enum.GetValues(typeof(SqlTokenId)).OfType<SqlTokenId>())
            {
                _descriptions[(byte) id] = Enum.GetName(typeof (SqlTokenId), id);
            }

            MinId = 0;
            // ContainsId accepts 0 to 31, but only ids that are enum values have a description, so
            // looking up any other id throws from the dictionary.
            MaxId = 0x1F; // 31
        }


        /// <summary>
        /// Determines whether the provider contains the specified id.
        /// </summary>
        /// <param name="id">The id to check for.</param>
        /// <returns>
        /// 	<c>True</c> if the provider contains the specified id; otherwise, <c>false</c>.
        /// </returns>
        public bool ContainsId(int id)
        {
            return (id >= MinId) && (id <= MaxId);
        }

        /// <summary>
        /// Gets the description for the specified id.
        /// </summary>
        /// <param name="id">The id to return the description for.</param>
        /// <returns>The description for the specified <see paramref="id"/>.</returns>
        public string GetDescription(int id)
        {
            return _descriptions[id];
        }

        /// <summary>
        /// Gets the key for the specified id.
        /// </summary>
        /// <param name="id">The id to return the key for.</param>
        /// <returns>The key for the specified <see paramref="id"/>.</returns>
        public string GetKey(int id)
        {
            // Key and description are both the enum member name.
            return _descriptions[id];
        }

        /// <summary>
        /// Returns the maximum id value contained in the instance.
        /// </summary>
        public int MaxId { get; private set; }

        /// <summary>
        /// Returns the minimum id value contained in the instance.
        /// </summary>
        public int MinId { get; private set; }


        private readonly Dictionary<int, string> _descriptions = new Dictionary<int, string>();
    }
}
