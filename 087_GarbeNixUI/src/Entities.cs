/*
 * Plain data holders with no logic beyond two constructors. TreeNodeCenter and TreeNodeDetail each
 * build trees by holding lists of their own type. ProductDetail, UtilityDetail and
 * TemplatesAndKitDetail share the catalog fields of ContentEntityBase. CreditCardRequest and
 * CreditCardResponse form a request and result pair for a card payment.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarbeNix.UI
{
    /// <summary>
    /// Child nodes sit in Nodes, which no constructor creates. It stays null until a caller assigns
    /// a list, unlike TreeNodeDetail.Children.
    /// </summary>
    public class TreeNodeCenter
    {
        public string Message { get; set; }
        public string SearchValue { get; set; }
        /// <summary>
        /// Left unset, this is the default struct, whose Key and Value are both null.
        /// </summary>
        public KeyValuePair<string, string> Value { get; set; }
        public string ID { get; set; }
        public string Title { get; set; }
        public IconReference IconReferenceFolderOpen { get; set; }
        public IconReference IconReferenceFolderClosed { get; set; }
        public IconReference IconReferenceDocument { get; set; }
        public List<TreeNodeCenter> Nodes { get; set; }
        public bool IsFolder { get; set; }
        private bool _isLoaded;
        /// <summary>
        /// The explicit backing field behaves exactly like an auto property, so reads and writes
        /// have no side effects.
        /// </summary>
        public bool IsLoaded { get { return _isLoaded; } set { _isLoaded = value; } }
        public bool IsNew { get; set; }
        private ContentCenterSectionTypes _contentCenterSectionType;
        /// <summary>
        /// Left unset, an enum property holds the enum's zero value, which need not be a named
        /// member.
        /// </summary>
        public ContentCenterSectionTypes ContentCenterSectionType { get { return _contentCenterSectionType; } set { _contentCenterSectionType = value; } }
        private ContentCenterSectionTypes _searchRequestType;
        public ContentCenterSectionTypes SearchRequestType { get { return _searchRequestType; } set { _searchRequestType = value; } }
        private ProductTypes _productType;    
        /// <summary>
        /// Like the other enum-typed properties, this holds the zero value of ProductTypes until
        /// assigned.
        /// </summary>
        public ProductTypes ProductType { get { return _productType; } set { _productType = value; } }    
        public string TargetUrl { get; set; }
        public string TempDirectory { get; set; }
        public string FileName { get; set; }
    }

    public class TreeNodeDetail
    {
        public TreeNodeDetail()
        {
            // Children starts as an empty list, so a new node can be walked or appended to without
            // a null check. The public setter can still replace it with null.
            Children = new List<TreeNodeDetail>();
        }

        public KeyValuePair<string, string> Value { get; set; }
        public string Id { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// This holds a plain string, not the IconReference class defined below.
        /// </summary>
        public string IconReference { get; set; }
        public string CategoryID { get; set; }
        public bool IsDownloaded { get; set; }
        public bool IsFolder { get; set; }

        public List<TreeNodeDetail> Children { get; set; }
        public string Name { get; set; }
    }

    /// <summary>
    /// Price is a string, so no numeric format is enforced here.
    /// </summary>
    public class ContentEntityBase
    {
        public string Category { get; set; }
        public string CategoryID { get; set; }
        public string Description { get; set; }
        public string Icon { get; set; }
        public bool IsFolder { get; set; }
        public bool IsNew { get; set; }
        public bool IsSharePointContent { get; set; }
        public string Name { get; set; }
        public string Price { get; set; }
    }

    /// <summary>
    /// It has the same members as TemplatesAndKitDetail. UtilityDetail differs by having
    /// DownloadLink in place of MasterFile.
    /// </summary>
    public class ProductDetail : ContentEntityBase
    {
        public string MasterFile { get; set; }
        public string PostDownloadLink { get; set; }
    }

    public class UtilityDetail : ContentEntityBase
    {
        public string DownloadLink { get; set; }
        public string PostDownloadLink { get; set; }
    }

    public class TemplatesAndKitDetail : ContentEntityBase
    {
        public string MasterFile { get; set; }
        public string PostDownloadLink { get; set; }
    }

    public class BlogHeader
    {
        public string Id { get; set; }
        public string Title { get; set; }
        public string BlogDate { get; set; }
        public string Author { get; set; }
        public string PreviewText { get; set; }
    }

    public class BlogDetail
    {
        public string BlogText { get; set; }
    }

    /// <summary>
    /// It carries BlogHeader's fields except Title, plus BlogDetail's BlogText and a ViewOnlineUrl,
    /// all in one object.
    /// </summary>
    public class CommunityBlog
    {
        public string Id { get; set; }
        public string BlogDate { get; set; }
        public string Author { get; set; }
        public string PreviewText { get; set; }
        public string BlogText { get; set; }
        public string ViewOnlineUrl { get; set; }
    }

    /// <summary>
    /// CommunityStencil, CommunityTemplate and CommunityToolBox have identical members but share no
    /// base type, so one cannot stand in for another.
    /// </summary>
    public class CommunityStencil
    {
        public string DownloadFile { get; set; }
        public string LongDescription { get; set; }
        public string FilePath { get; set; }
    }

    public class CommunityTemplate
    {
        public string DownloadFile { get; set; }
        public string LongDescription { get; set; }
        public string FilePath { get; set; }
    }

    public class CommunityToolBox
    {
        public string DownloadFile { get; set; }
        public string LongDescription { get; set; }
        public string FilePath { get; set; }
    }

    public class CommunityNewsFeed
    {
        public string Link { get; set; }
        public string Description { get; set; }
    }

    public class DownloadHeader
    {
        /// <summary>
        /// The section type is a string here, while TreeNodeCenter holds it as the
        /// ContentCenterSectionTypes enum.
        /// </summary>
        public string ContentCenterSectionType { get; set; }
        public string ProductCode { get; set; }
        public string SearchValue { get; set; }
        public string ContentID { get; set; }
        public string Category { get; set; }
    }

    // Credit card payment request
    public class CreditCardRequest
    {
        public string Email { get; set; }
        public string BillingAddress { get; set; }
        public string BillingState { get; set; }
        public string BillingPostalCode { get; set; }
        /// <summary>
        /// Card number, security code and expiry are all kept as unvalidated strings, so no format
        /// or range is checked by this type.
        /// </summary>
        public string CardNumber { get; set; }
        public string SecurityCode { get; set; }
        public string ExpirationMonth { get; set; }
        public string ExpirationYear { get; set; }
    }

    // Credit card payment response
    public class CreditCardResponse
    {
        /// <summary>
        /// OrderID and LicenseKeyCount read 0 when the response never set them.
        /// </summary>
        public int OrderID { get; set; }
        public bool IsPaid { get; set; }
        public string PaymentTransactionID { get; set; }
        public string OrderDescription { get; set; }
        public string OrderName { get; set; }
        public string PaymentMethod { get; set; }
        public string IsFulfilledMessage { get; set; }
        public int LicenseKeyCount { get; set; }
    }

    public class SearchResultEntry
    {
        public string ID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public int Size { get; set; }
        public string Market { get; set; }
        public string Version { get; set; }
        public string PostLink { get; set; }
        /// <summary>
        /// An unset Updated reads DateTime.MinValue, not null.
        /// </summary>
        public DateTime Updated { get; set; }

        public KeyValuePair<string, string> Value { get; set; }
    }
    public class IconReference
    {
        /// <summary>
        /// The parameters share the property names, so the this. prefix is what makes the lines
        /// assign the properties. Without it, each parameter would be assigned to itself. Because
        /// there is no parameterless constructor, both values must be supplied.
        /// </summary>
        public IconReference(string Category, string Name)
        {
            this.Category = Category;
            this.Name = Name;
        }
       
        public string Category { get; set; }
        public string Name { get; set; }
    }
}
