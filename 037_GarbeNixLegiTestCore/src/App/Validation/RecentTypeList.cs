// ReSharper disable once CheckNamespace
namespace App.Validation
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;

    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Core.Helper;

    #endregion

    /// <summary>
    /// Keeps a recent-types list in one file; the constructor hands the static SerializeType and
    /// DeserializeType converters to the base RecentList&lt;Type&gt;, which uses them to turn
    /// entries into XElement and back.
    /// </summary>
    internal class RecentTypeList : RecentList<Type>
    {
        #region Constants

        private const string IdAttributeName = "Type";

        #endregion

        #region Fields

        private readonly string _filePath;

        #endregion

        #region Constructors and Destructors

        public RecentTypeList(string filePath)
            : base(SerializeType, DeserializeType)
        {
            // A blank or whitespace-only path is rejected as well as null, and all three cases
            // throw ArgumentNullException.
            if (string.IsNullOrWhiteSpace(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            this._filePath = filePath;
        }

        #endregion

        #region Public Methods and Operators

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Is Valid")]
        public void Load()
        {
            // A missing file leaves the list untouched. If reading or de-duplicating fails, the
            // catch clears the list, so a bad file gives an empty list and the exception is not
            // passed on.
            if (File.Exists(this._filePath))
            {
                try
                {
                    this.LoadContentFrom(this._filePath);
                    this.RemoveDuplicates();
                }
                catch
                {
                    this.Clear();
                }
            }

            // This runs whether or not the file existed. The loop repeats until the list holds no
            // null entry.
            while (this.Any(x => x == null))
            {
                this.Remove(null);
            }
        }

        private void RemoveDuplicates()
        {
            if (!this.Any())
            {
                return;
            }

            // Remove all duplicates
            var distinctList = new List<Type>(this).Distinct()
                                                    .ToList();

            // For each distinct type, count how often it occurs and remove that many minus one, so
            // one copy is kept. Example: [A, B, A, A] gives A a count of 3, so A is removed twice
            // and B is left alone.
            foreach (var distinctType in distinctList)
            {
                var duplicateIndexes = this.Where(x => x == distinctType)
                                           .Count();

                for (var x = duplicateIndexes; x > 1; x--)
                {
                    this.Remove(distinctType);
                }
            }
        }

        public void Save()
        {
            // Nulls are stripped first because SerializeType throws on a null type.
            while (this.Any(x => x == null))
            {
                this.Remove(null);
            }

            this.SaveContentTo(this._filePath);
        }

        #endregion

        #region Methods

        public static XElement SerializeType(Type type)
        {
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            // The element uses "Type" as its identifying attribute name.
            return TypeHelper.TypeToXElement(IdAttributeName, type);
        }

        public static Type DeserializeType(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            return TypeHelper.TypeFromXElement(element);
        }

        #endregion
    }
}
