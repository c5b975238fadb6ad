using System;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Options
{
    /// <summary>
    /// Provides a test setting that uses the test element picker.
    /// </summary>
    public class TestElementPickerOption : ComposedOption<Guid>, ITestElementOption
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestElementPickerOption" /> class.
        /// </summary>
        /// <param name="elementName">The name of the test element.</param>
        /// <param name="title">The title of the test element picker.</param>
        /// <param name="description">The description shown in the property grid.</param>
        /// <param name="prompt">The prompt to be shown above the test element picker control.</param>
        /// <param name="selector">The test element selector.</param>
        public TestElementPickerOption(String elementName, String title, String description, String prompt,
            Func<ITestElement, Boolean> selector)
            : base(elementName, title, description, Guid.Empty, new TestElementPickerOptionEditor(selector, prompt))
        {
        }

        /// <summary>
        /// Sets the associated test element.
        /// </summary>
        /// <param name="element">The associated test element. This can't be null: the editor rejects it.</param>
        public void SetAssociatedTestElement(ITestElement element)
        {
            // If the editor is not an ITestElementOptionEditor, the call is silently ignored.
            var editor = Editor as ITestElementOptionEditor;
            editor?.SetAssociatedTestElement(element);
        }
    }
}
