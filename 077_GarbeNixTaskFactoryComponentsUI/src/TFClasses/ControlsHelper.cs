/*
 * Static helpers for editor windows. They load images, icons and syntax definitions from the
 * assembly's embedded resources and fill a syntax-highlighting text box. LoadSyntaxBox can pick a
 * syntax definition before it sets the text. The definition either comes from an embedded XML
 * resource parsed by LoadSyntaxFile or is handed over as a file path.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using System.Windows.Media.Imaging;
using System.Reflection;
using System.Windows.Controls.Primitives;
using Alsing.Windows.Forms;

namespace GarbeNix.TaskFactory.Components.UI.TFClasses
{
    public static class ControlsHelper
    {
        /// <summary>
        /// Returns a fixed string and does not read the assembly version.
        /// </summary>
        public static string GetVersionNumber()
        {
            return "140";
        }

        public static BitmapImage GetImageFromResources(string path)
        {
            // The resource name must be the full manifest name. The stream is handed to the bitmap
            // and not closed here.
            Stream StreamRead = Assembly.GetExecutingAssembly().GetManifestResourceStream(path);
            BitmapImage SrcImg = new BitmapImage();

            SrcImg.BeginInit();
            SrcImg.StreamSource = StreamRead;
            SrcImg.EndInit();

            return SrcImg;
        }

        public static BitmapFrame GetIconFromResources(string path)
        {
            Stream StreamRead = Assembly.GetExecutingAssembly().GetManifestResourceStream(path);
            return BitmapFrame.Create(StreamRead);
        }

        /// <summary>
        /// The syntax is loaded only when flagLoadSyntaxFile is true and syntaxFile is non-empty.
        /// embeddedRes chooses between parsing an embedded resource and giving the document a path.
        /// The text is set after the syntax so highlighting applies to it.
        /// </summary>
        public static void LoadSyntaxBox(string expr, SyntaxBoxControl synBox, string syntaxFile, bool embeddedRes, bool flagLoadSyntaxFile)
        {
            Alsing.SourceCode.SyntaxDocument doc = synBox.Document;
            if ((flagLoadSyntaxFile == true) && (!string.IsNullOrEmpty(syntaxFile)))
            {
                if (embeddedRes == true)
                {
                    Alsing.SourceCode.SyntaxDefinition sd = LoadSyntaxFile(syntaxFile);
                    doc.Parser.Init(sd);
                }
                else
                {
                    doc.SyntaxFile = syntaxFile;
                }
            }

            doc.Text = expr;

            // Focus errors are swallowed so that the text still loads when the control cannot take
            // focus.
            try
            {
                synBox.Focus();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns null when no resource has that name. Otherwise it reads the whole resource as
        /// text and parses it as XML. The finally block closes the reader and the stream on every
        /// path, including when parsing throws.
        /// </summary>
        private static Alsing.SourceCode.SyntaxDefinition LoadSyntaxFile(string syntaxResourceName)
        {
            StreamReader reader = null;
            Stream stream = null;
            try
            {
                stream =
                    Assembly.GetExecutingAssembly().
                        GetManifestResourceStream(syntaxResourceName);

                if (stream != null)
                {
                    reader = new StreamReader(stream);
                    var surfaceSyntaxXml = reader.ReadToEnd();
                    var syntaxLoader = new Alsing.SourceCode.SyntaxDefinitionLoader();
                    return syntaxLoader.LoadXML(surfaceSyntaxXml);
                }

                return null;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader.Dispose();
                }

                if (stream != null)
                {
                    stream.Close();
                    stream.Dispose();
                }
            }
        }
    }

}
