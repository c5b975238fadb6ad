/*
 * Holds one layout record: a numeric id, the package's id and name, three blocks of XML kept as
 * raw text, and optional created and updated timestamps. Every property reads and writes its own
 * backing field directly. None of them validates, parses or tracks changes, so callers fill the
 * object one property at a time after the parameterless constructor.
 */
using System;

namespace GarbeNix.Common.Wrappers
{
  public class PackageLayout
    {
        #region Member Variables

        private long iLayoutId;
        private string iPackageId;
        private string iPackageName;
        /// <summary>
        /// The XML is kept as an unparsed string, and nothing here checks that it is well formed,
        /// so null or any text is accepted.
        /// </summary>
        private string iLayoutXml;
        private string iTaskListXml;

        /// <summary>
        /// Nullable, so an unset timestamp reads as null rather than DateTime.MinValue.
        /// </summary>
        private DateTime? iCreatedOn;
        private DateTime? iLastUpdatedOn;
        private string iDataFlowLayoutXml;
        #endregion


        #region Constructors

        /// <summary>
        /// Sets nothing: the strings start null, LayoutId starts at 0 and both dates start null.
        /// </summary>
        public PackageLayout()
        { }


        #endregion

        #region Public Properties

        public long LayoutId
        {
            get { return this.iLayoutId; }
            set { this.iLayoutId = value; }
        }

        public string PackageId
        {
            get { return this.iPackageId; }
            set { this.iPackageId = value; }
        }

        public string PackageName
        {
            get { return this.iPackageName; }
            set { this.iPackageName = value; }
        }

        public string LayoutXml
        {
            get { return this.iLayoutXml; }
            set { this.iLayoutXml = value; }
        }

        public string TaskListXml
        {
            get { return this.iTaskListXml; }
            set { this.iTaskListXml = value; }
        }

        public DateTime? CreatedOn
        {
            get { return this.iCreatedOn; }
            set { this.iCreatedOn = value; }
        }

        public DateTime? LastUpdatedOn
        {
            get { return this.iLastUpdatedOn; }
            set { this.iLastUpdatedOn = value; }
        }

        public string DataFlowLayoutXml

        {
            get { return this.iDataFlowLayoutXml; }
            set { this.iDataFlowLayoutXml = value; }
        }

        #endregion

    }
}
