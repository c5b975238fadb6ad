/*
 * Template string tied to a test object, a comparison side and a column name, with a copy
 * constructor that builds this class from any IHyperLinkTemplate.
 */
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class HyperLinkTemplate : IHyperLinkTemplate
    {
        public HyperLinkTemplate()
        {

        }

        /// <summary>
        /// Copies the five interface members one by one. A null argument throws
        /// NullReferenceException at the first read.
        /// </summary>
        public HyperLinkTemplate(IHyperLinkTemplate hyperLinkTemplate)
        {
            Id = hyperLinkTemplate.Id;
            TestObjectId = hyperLinkTemplate.TestObjectId;
            Template = hyperLinkTemplate.Template;
            Side = hyperLinkTemplate.Side;
            ColumnName = hyperLinkTemplate.ColumnName;
        }

		public virtual long Id { get; set; }

 		public virtual long TestObjectId { get; set; }

 		public virtual string Template { get; set; }

 		public virtual ComparisonSide Side { get; set; }

		public virtual string ColumnName { get; set; }
	}
}
