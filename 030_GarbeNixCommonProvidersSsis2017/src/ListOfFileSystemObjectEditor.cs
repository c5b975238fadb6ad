#region

using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis.Dialogs;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis.Interfaces;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;

#endregion

namespace GarbeNix.Common.Providers.Ssis2017
{
    /// <summary>
    ///     Component for managing a list of file system objects for use in the design of a component.
    /// </summary>
    public class ListOfFileSystemObjectEditor : IComposedOptionEditor<IList<FileSystemObject>>
    {
        #region IComposedOptionEditor Members

        /// <summary>
        ///     Serializes the specified instance of
        ///     <see cref="IList{FileSystemObject}" />.
        /// </summary>
        /// <param name="value">The value to serialize.</param>
        /// <returns>A string representing the value serialized.</returns>
        public string Serialize(IList<FileSystemObject> value)
        {
            if (value == null) throw new ArgumentNullException("value");

            // The root element is named Objects; Deserialize reads each of its direct
            // children as one item, whatever name ConvertToXElement gives it.
            XElement xml = new XElement("Objects");
            foreach (var item in value)
            {
                xml.Add(item.ConvertToXElement(true));
            }

            return xml.ToString();
        }

        /// <summary>
        ///     Deserializes the specified value into an instance of <see cref="IList{FileSystemObject}" />.
        /// </summary>
        /// <param name="value">The string representation of the serialized object.</param>
        /// <returns>A new instance of <see cref="IList{FileSystemObject}" /> with all serialized settings applied.</returns>
        public IList<FileSystemObject> Deserialize(string value)
        {
            // Throws on a null string or on malformed XML. A root with no children gives an
            // empty list.
            return XElement.Parse(value).Elements().Select(x => FileSystemObject.ConvertFromXElement(x)).ToList();
        }

        /// <summary>
        ///     Shows the editor form used to customize the instance of <see cref="IList{FileSystemObject}" />.
        /// </summary>
        /// <param name="value">The value to show in the editor.</param>
        /// <param name="owner">The handle of the owner window.</param>
        /// <returns>The updated instance of <see cref="IList{FileSystemObject}" />.</returns>
        public ComposedEditorResult<IList<FileSystemObject>> ShowEditor(IList<FileSystemObject> value, IntPtr owner)
        {
            // Only the first entry is used as the initial selection, and any others are not shown
            // in the dialog.
            var fileSystemObject = value.FirstOrDefault();
            SsisSourceSelectorDialog dlg = new SsisSourceSelectorDialog(new SsisSourceProvider(new PackageHelper()),
                fileSystemObject, (location, targetSourceProvider) => { });

            dlg.ShowDialog(owner);

            // The result is taken from SelectedLocation no matter how the dialog was closed, so a
            // location chosen before cancelling still counts.
            if (dlg.SelectedLocation != null)
            {
                // The editor always returns at most one item, even though the type is a list.
                return ComposedEditorResult<IList<FileSystemObject>>.Valid(new[] { dlg.SelectedLocation });
            }

            return ComposedEditorResult<IList<FileSystemObject>>.Invalid(Strings.ListOfFileSystemObjectEditor_At_least_one_package_must_be_selected_);
        }

        /// <summary>
        ///     Shows the editor.
        /// </summary>
        /// <param name="owner">The handle of the owner window.</param>
        /// <returns>A new instance of <see cref="IList{FileSystemObject}" />.</returns>
        public ComposedEditorResult<IList<FileSystemObject>> ShowEditor(IntPtr owner)
        {
            // Starts from an empty list, so the dialog opens with no preselected location.
            return ShowEditor(new List<FileSystemObject>(), owner);
        }

       

        /// <summary>
        ///     Gets the string to display in the property pane for the property containing the specified value.
        /// </summary>
        /// <param name="value">The value containing the settings to display.</param>
        /// <returns>The string to display in the properties pane</returns>
        /// <exception cref="ArgumentNullException"><paramref name="value" /> is <b>null</b>.</exception>
        public string GetShownValue(IList<FileSystemObject> value)
        {
            if (value == null) throw new ArgumentNullException("value");

            // Joins the names with ", ", for example "A, B, C". An empty list shows the
            // none-selected text instead, because Aggregate would throw on an empty sequence.
            return value.Count > 0 ? value.Select(x => x.Name).Aggregate((x, y) => x + ", " + y) : Strings.Editor_None_Selected;
        }

        #endregion
    }
}
