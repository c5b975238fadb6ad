using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion;
using GarbeNix.TaskFactory.Components.UI.Transforms.TimezoneConversion;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;
using Application = System.Windows.Forms.Application;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Components.UI.Tests
{
    /// <summary>
    /// A WinForms editor made from its component's UITypeName, opened on the component as the designer does; the test
    /// plays the user (closes the boxes that come up, fills the form, clicks OK) and reads what the component holds.
    /// </summary>
    public class WinFormsEditorTests
    {
        /// <summary>Shows the editor; once its form is up and no other box is open, sets the controls' texts and clicks the button.</summary>
        private static bool Run<TForm>(Func<bool> show, IDictionary<string, string> texts, string button, List<string> boxes) where TForm : Form
        {
            int ticks = 0;
            bool acted = false;
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    var forms = Application.OpenForms.Cast<Form>().ToList();
                    var editor = forms.OfType<TForm>().FirstOrDefault();
                    var others = forms.Where(f => f != editor && f.Visible).ToList();
                    foreach (var box in others) { boxes.Add(box.Text); box.Close(); }
                    if (editor != null && !acted && others.Count == 0)
                    {
                        acted = true;
                        editor.BeginInvoke(new MethodInvoker(() =>
                        {
                            foreach (var t in texts) editor.Controls.Find(t.Key, true).Single().Text = t.Value;
                            ((IButtonControl)editor.Controls.Find(button, true).Single()).PerformClick();
                        }));
                    }
                    else if (++ticks > 150) forms.ForEach(f => f.Close());
                };
                timer.Start();
                return show();
            }
        }

        [Fact]
        public void TimezoneConversionEditorSavesTheChosenZonesAndDateColumn()
        {
            // The data flow: an upstream output with a date column, attached to the transform's input.
            var pipe = new MainPipeClass();
            var upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New();
            var date = upstream.OutputColumnCollection.New();
            date.Name = "OrderDate";
            date.SetDataTypeProperties(DataType.DT_DBTIMESTAMP, 0, 0, 0, 0);
            var component = pipe.ComponentMetaDataCollection.New();
            component.ComponentClassID = typeof(TimezoneConversionTransform).AssemblyQualifiedName;
            component.Instantiate().ProvideComponentProperties();
            pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection[0]);

            var uiTypeName = ((DtsPipelineComponentAttribute)typeof(TimezoneConversionTransform).GetCustomAttributes(typeof(DtsPipelineComponentAttribute), false).Single()).UITypeName;
            var editor = (IDtsComponentUI)Activator.CreateInstance(typeof(TimezoneConversionUI).Assembly.GetType(uiTypeName.Split(',')[0], true));
            editor.Initialize(component, null);
            var package = new Package();
            var boxes = new List<string>();
            var texts = new Dictionary<string, string>
            {
                { "OriginalTimezoneStaticValueTextEdit", "UTC" },
                { "ConvertedTimezoneStaticValueTextbox", "Europe/Oslo" },
                { "DataSourceColumnLookupEdit", "OrderDate" },
                { "OutputColumnNameTextbox", "OsloDate" },
            };

            Assert.True(Run<TimezoneConversionForm>(() => editor.Edit(null, package.Variables, package.Connections), texts, "OKButton", boxes), string.Join("; ", boxes));
            Assert.Equal("UTC", component.CustomPropertyCollection["OriginalTimeZoneValue"].Value);
            Assert.Equal("Europe/Oslo", component.CustomPropertyCollection["ConvertedTimeZoneValue"].Value);
            Assert.Equal("#" + date.LineageID, component.CustomPropertyCollection["SourceColumnID"].Value);
            Assert.Equal("OsloDate", component.OutputCollection[0].OutputColumnCollection.Cast<IDTSOutputColumn100>().Single().Name);
        }
    }
}
