/*
 * Saves a set of option categories to an XML settings file and loads them back.
 * LoadOptionsOrCreateDefault is the entry point. An existing file is read by LoadContentFrom,
 * which parses the document and hands its root to FromXElement. A missing file is created by
 * writing the categories' current default state through SaveContentTo. Parse and I/O failures
 * become load warnings on the collection, not exceptions, and the two events tell listeners that a
 * load or save has finished.
 */
using System;
using System.Globalization;
using System.IO;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using System.Xml;
using System.Xml.Linq;

namespace GarbeNix.Common.Options
{
    public class OptionCategoryCollection :
        OptionContainer<IOptionCategory>, IOptionCategoryCollection, IPersistableCollection
    {
        public event EventHandler<EventArgs> OptionsLoaded;
        public event EventHandler<EventArgs> OptionsSaved;

        public OptionCategoryCollection(string elementName)
            : base(elementName, Resources.OptionCategoryCollection_FeatureOptions,
                   Resources.OptionCategoryCollection_FeatureLevelOptions)
        {
        }

        public void LoadOptionsOrCreateDefault(string settingsFile, string featureTitle)
        {
            if (File.Exists(settingsFile))
            {
                try
                {
                    // Only XmlException and IOException are turned into warnings below; any other
                    // exception from loading reaches the caller.
                    this.LoadContentFrom(settingsFile);
                }
                catch (XmlException)
                {
                    AddCollectionLoadWarning(new OptionsFileLoadWarning(featureTitle, settingsFile));
                }
                catch (IOException)
                {
                    AddCollectionLoadWarning(new LockedFileLoadWarning(string.Format(
                                                 CultureInfo.CurrentCulture,
                                                 Resources.OptionCategoryCollection_FeatureContentDescription,
                                                 featureTitle), settingsFile));
                }
            }
            else
            {
                // The directory must exist before the file can be created, and the defaults the
                // categories hold now become the new file's content.
                FileHelper.EnsureDirectoryExistsForFile(settingsFile);
                this.SaveContentTo(settingsFile);
            }
        }

        #region IPersistableCollection Members

        public void SaveContentTo(Stream stream)
        {
            var doc = new XDocument(ToXElement());

            // CheckCharacters is off here and also on the reader in LoadContentFrom, so text that
            // this writer lets through is accepted when read back.
            using (XmlWriter writer = XmlWriter.Create(stream, new XmlWriterSettings
                                                                    {
                                                                        CheckCharacters = false
                                                                    }))
            {
                doc.Save(writer);
            }

            // Raised after the using block has disposed the writer, so the document has been
            // flushed to the stream by then.
            OptionsSaved.Raise(this);
        }

        public void LoadContentFrom(Stream stream)
        {
            using (XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings {CheckCharacters = false}))
            {
                var doc = XDocument.Load(reader);
                FromXElement(doc.Root);
                // Raised only after FromXElement returns, so if parsing throws, listeners are not
                // notified.
                OptionsLoaded.Raise(this);
            }
        }
        #endregion
    }
}
