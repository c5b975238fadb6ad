#region Using Statements
using System;
using System.Collections.Generic;

using CommonUnpacker = GarbeNix.Common.Rest.Unpackers.StringUnpacker;
#endregion // Using Statements

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers
{
    /// <summary>
    /// An IUnpacker for flat string data.
    /// </summary>
    public class StringUnpacker : IUnpacker 
        , IGetSingleToken
    {
        /// <summary>
        /// The pattern applied to the whole input before the column expressions.
        /// </summary>
        private readonly string regExPattern;

        /// <summary>
        /// A map of output column names to the regular expressions that extract them.
        /// </summary>
        private readonly Dictionary<string, string> columns;

        private readonly CommonUnpacker unpacker;

        /// <summary>
        /// The constructor for StringUnpacker.
        /// </summary>
        /// <param name="regExPattern">The Regex pattern.</param>
        /// <param name="columns">A map of the desired column names to their respective Regex expressions. This cannot be null.</param>
        /// <exception cref="System.ArgumentNullException"><para><paramref name="columns"/> null</para></exception>
        public StringUnpacker(string regExPattern, Dictionary<string, string> columns)
        {
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }

            this.regExPattern = regExPattern;
            this.columns = columns;
            this.unpacker = new CommonUnpacker();
        }

        /// <summary>
        /// Unpacks the given data.
        /// </summary>
        /// <param name="packedData">The given data.</param>
        /// <returns>A list of dictionaries whose keys are the column name and the value relates to the column value.</returns>
        public List<Dictionary<string, object>> UnpackData(string packedData)
        {
            // No null or empty check is done here, so that handling is left to the common
            // unpacker.
            return (List<Dictionary<string, object>>)unpacker.UnpackData(columns, regExPattern, packedData);
        }

        /// <summary>
        /// Unlike the JSON and XML versions, the arguments are passed through without any null or
        /// empty checks.
        /// </summary>
        public object GetSingleToken(string data, string token)
        {
            return unpacker.GetSingleValue(data, token);
        }
    }
}
