/*
 * An option of any value type whose behaviour comes from an IComposedOptionEditor: the constructor
 * copies the editor's serialize, deserialize, show-editor and display-text methods into delegates,
 * so the option holds no conversion logic of its own.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.Common.Options
{
    public class ComposedOption<T> : Option<T>
    {
        public IComposedOptionEditor<T> Editor { get; private set; }
        public Func<T, string> GetShownValue { get; private set; }
        /// <summary>
        /// Takes the current value and an IntPtr and returns a ComposedEditorResult saying whether
        /// a new value was accepted.
        /// </summary>
        public Func<T, IntPtr, ComposedEditorResult<T>> ShowEditor { get; private set; }

        public ComposedOption([Localizable(false)] string elementName, string title, string description, T defaultValue, IComposedOptionEditor<T> editor) :
            base(elementName, title, description, defaultValue)
        {
            Editor = editor;

            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            // These method-group conversions bind to this editor instance, so any state the editor
            // keeps is shared by all four delegates.
            Serialize = editor.Serialize;
            Deserialize = editor.Deserialize;
            ShowEditor = editor.ShowEditor;
            GetShownValue = editor.GetShownValue;
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.ComposedOptions<T>().Add(this);
        }
    }
}
