/*
 * Unpacks text with a regular expression by handing the pattern and column map to a shared string
 * unpacker, and returns its rows as a list; single values come from the same helper.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GarbeNix.Common.Rest.Unpackers;


namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    public class StringUnpacker : IUnpacker, IGetSingleToken
    {
        private readonly string _regExPattern;
        private readonly Dictionary<string, string> _columns;
        private readonly GarbeNix.Common.Rest.Unpackers.StringUnpacker _restStringUnpacker;

        /// <summary>
        /// Only the column map is checked for null; the pattern is passed through as given.
        /// </summary>
        public StringUnpacker(string regExPattern, Dictionary<string, string> columns)
        {
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }
            _regExPattern = regExPattern;
            _columns = columns;
            _restStringUnpacker = new GarbeNix.Common.Rest.Unpackers.StringUnpacker();
        }

        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
               return _restStringUnpacker.UnpackData(_columns, _regExPattern, packedData).ToList();
              
        }

        /// <summary>
        /// Looks up one value directly from the given data and token, without using the stored
        /// pattern or column map.
        /// </summary>
        public object GetSingleToken(string data, string token)
        {
            return _restStringUnpacker.GetSingleValue(data, token);
        }
    }
}
