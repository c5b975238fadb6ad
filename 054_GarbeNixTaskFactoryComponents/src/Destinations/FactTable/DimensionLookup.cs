using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// Encap_sulates a dimension table to lookup in the Fact Table Destination Component.
    /// </summary>
    public class DimensionLookup
    {
        /// <summary>
        /// This constructor leaves DimensionColumns null, so it must be assigned before
        /// FindColumnById is called.
        /// </summary>
        public DimensionLookup()
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DimensionLookup"/> class.
        /// </summary>
        /// <param name="dimensionTableName">The dimension table name.</param>
        /// <param name="dimensionTableAlias">The dimension table alias.</param>
        /// <param name="lookupCriteria">The lookup criteria.</param>
        /// <param name="dimensionColumns">The dimension columns.</param>
        /// <param name="lookupFailureAction">The lookup failure action.</param>
        /// <exception cref="System.ArgumentNullException">
        /// dimensionTableName
        /// or
        /// lookupCriteria
        /// or
        /// dimensionColumns
        /// </exception>
        /// <exception cref="System.ArgumentNullException">dimensionTableName</exception>
        public DimensionLookup(string dimensionTableName, string dimensionTableAlias, string lookupCriteria,
            List<DimensionColumn> dimensionColumns, LookupFailureActionEnum lookupFailureAction)
        {
            // An empty table name is rejected the same way as null. An empty criteria string is
            // allowed.
            if (string.IsNullOrEmpty(dimensionTableName))
            {
                throw new ArgumentNullException("dimensionTableName");
            }
            if (lookupCriteria == null)
            {
                throw new ArgumentNullException("lookupCriteria");
            }
            if (dimensionColumns == null)
            {
                throw new ArgumentNullException("dimensionColumns");
            }

            this.DimensionTableName = dimensionTableName;
            this.LookupCriteria = lookupCriteria;
            this.DimensionColumns = dimensionColumns;
            this.LookupFailureAction = lookupFailureAction;
            // The alias is optional. DisplayName falls back to the table name when the alias is
            // null or empty.
            this.DimensionTableAlias = dimensionTableAlias;

        }

        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>
        /// The display name.
        /// </value>
        public string DisplayName
        {
            get
            {
                return
                      string.IsNullOrEmpty(this.DimensionTableAlias) ? this.DimensionTableName : this.DimensionTableAlias;
            }
        }


        /// <summary>
        /// Gets the column hash.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        public string GetColumnHash(DimensionColumn column)
        {
            // The hash depends only on these strings, so it is stable across runs and stays the
            // same when IDs change. Null parts concatenate as empty.
            byte[] bytes = Encoding.UTF8.GetBytes(this.DimensionTableName + this.DimensionTableAlias +
                                                  column.ColumnName + column.Alias);
            // SHA-1 gives 20 bytes, so the result is always 40 uppercase hex characters.
            SHA1Managed sha1 = new SHA1Managed();
            byte[] hash = sha1.ComputeHash(bytes);
            StringBuilder sb = new StringBuilder();
            foreach (byte b in hash)
            {
                sb.Append(b.ToString("X2"));
            }

            return sb.ToString();
        }

        public DimensionColumn FindColumnById(string id)
        {
            // Returns null when no column has this ID, and the first match if IDs repeat.
            return DimensionColumns.FirstOrDefault(x => x.ID == id);
        }

        /// <summary>
        /// Gets or sets the name of the dimension table.
        /// </summary>
        /// <value>
        /// The name of the dimension table.
        /// </value>
        public string DimensionTableName { get; set; }

        /// <summary>
        /// Gets the dimension table alias.
        /// </summary>
        /// <value>
        /// The dimension table alias.
        /// </value>
        public string DimensionTableAlias { get; set; }

        /// <summary>
        /// Gets dimension columns.
        /// </summary>
        /// <value>
        /// The columns.
        /// </value>
        public List<DimensionColumn> DimensionColumns { get; set; }

        /// <summary>
        /// Gets the lookup criteria.
        /// </summary>
        /// <value>
        /// The lookup criteria.
        /// </value>
        public string LookupCriteria { get; set; }

        /// <summary>
        /// Gets the lookup failure action.
        /// </summary>
        /// <value>
        /// The lookup failure action.
        /// </value>
        public LookupFailureActionEnum LookupFailureAction { get; set; }

        /// <summary>
        /// How to respond to a failed lookup.
        /// </summary>
        public enum LookupFailureActionEnum
        {
            Fail,

            /// <summary>
            /// The Description text is what gets shown instead of the member name.
            /// </summary>
            [Description("Set To Default")]
            SetToDefault
        }
    }
}
