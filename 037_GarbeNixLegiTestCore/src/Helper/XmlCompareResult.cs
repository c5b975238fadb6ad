using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Models the result of a xml compare operation
    /// </summary>
    public class XmlCompareResult
    {
        readonly string message;

        /// <summary>
        /// Initializes a new instance of the XmlCompareResult class.
        /// </summary>
        /// <param name="result">The XmlDocumentCompareResult.</param>
        public XmlCompareResult(ICollection<XmlDiffNode> result)
        {
            if (result == null)
            {
                throw new ArgumentNullException(nameof(result));
            }

            // Any difference at all makes the result fail; an empty collection is the only
            // success.
            if (result.Any())
            {
                this.Succeeded = false;
                // The message starts with the heading text, and each difference appends its XPath
                // and description through the format string. For two differences, the format is
                // applied twice, each call wrapping the text built so far.
                var message = result.Aggregate(
                    Strings.XmlCompareResult_XmlCompareResult_XmlErrors,
                    (accumulated, node) =>
                    string.Format(
                        System.Globalization.CultureInfo.CurrentCulture,
                        Strings.XmlCompareResultMessageFormat,
                        accumulated,
                        node.XPath,
                        node.Description));
                this.message = message;
            }
            else
            {
                this.Succeeded = true;
                // Success always carries an empty message, never null.
                this.message = string.Empty;
            }
        }

        /// <summary>
        /// Gets a message with details about any differences.
        /// </summary>
        public string Message
        {
            get { return this.message; }
        }

        /// <summary>
        /// Gets a value indicating if the compare was successful.
        /// </summary>
        public bool Succeeded { get; }
    }
}
