/*
 * Interfaces for a settings tree in which a category collection holds categories, each category
 * holds named groups, and each group holds options. A group's options can be read as one
 * enumeration or through collections split by value type. Categories, groups and options all carry
 * a title, description, element name and load warnings, and each level converts to and from an
 * XElement. Operations over options go through IOptionVisitor, and composed options hand string
 * conversion and editing to an IComposedOptionEditor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Security;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Serialize and Deserialize turn a composed value into a string and back, and GetShownValue
    /// gives a separate string form of the value.
    /// </summary>
    public interface IComposedOptionEditor<T> 
    {
        String Serialize(T value);
        T Deserialize(String value);
        /// <summary>
        /// The owner is passed as a raw IntPtr handle rather than as a managed window object.
        /// </summary>
        ComposedEditorResult<T> ShowEditor(T value, IntPtr owner);
        String GetShownValue(T value);
    }

    public interface IOption : IOptionElement, IXElementSerializable
    {
        /// <summary>
        /// Entry point for the visitor pattern, because IOptionVisitor has one Visit overload for
        /// each concrete option type.
        /// </summary>
        void Accept(IOptionVisitor visitor);
        void AddToGroup(IOptionGroup group);
    }

    public interface IOptionCategory : IOptionElement, IXElementSerializable
    {
        IEnumerable<IOptionGroup> Groups { get; }
        IOptionGroup this[[Localizable(false)] string elementName] { get; }
        Image SmallImage { get; }
    }

    /// <summary>
    /// The top of the tree, which is both enumerable and persistable; two events mark loading and
    /// saving, and LoadWarnings exposes LoadWarning entries.
    /// </summary>
    public interface IOptionCategoryCollection : IEnumerable<IOptionCategory>, IPersistableCollection
    {
        IOptionCategory this[[Localizable(false)] string elementName] { get; }
        event EventHandler<EventArgs> OptionsLoaded;
        event EventHandler<EventArgs> OptionsSaved;
        IEnumerable<LoadWarning> LoadWarnings { get; }
        void LoadOptionsOrCreateDefault(string settingsFile, string featureTitle);
    }

    public interface IOptionElement : IXElementSerializable
    {
        string Title { get; }
        string Description { get; }
        IEnumerable<LoadWarning> LoadWarnings { get; }
        string ElementName { get; }
    }

    /// <summary>
    /// A group enumerates its options directly and also hands out typed collections, with fixed
    /// properties for primitive, string, SecureString, Color and Font values.
    /// </summary>
    public interface IOptionGroup : IEnumerable<IOption>, IOptionElement, IXElementSerializable
    {
        ITypedOptionCollection<Boolean> BoolOptions { get; }
        ITypedOptionCollection<Int16> Int16Options { get; }
        ITypedOptionCollection<Int32> Int32Options { get; }
        ITypedOptionCollection<Int64> Int64Options { get; }
        ITypedOptionCollection<Single> FloatOptions { get; }
        ITypedOptionCollection<Double> DoubleOptions { get; }
        ITypedOptionCollection<Decimal> DecimalOptions { get; }
        ITypedOptionCollection<String> StringOptions { get; }
        ITypedOptionCollection<SecureString> SecureStringOptions { get; }
        ITypedOptionCollection<Color> ColorOptions { get; }
        ITypedOptionCollection<Font> FontOptions { get; }
        
        /// <summary>
        /// Enum, list and composed collections are generic methods rather than properties, because
        /// C# properties cannot take type parameters.
        /// </summary>
        ITypedOptionCollection<T> EnumOptions<T>();
        ITypedOptionCollection<T> DropDownListOptions<T>();
        ITypedOptionCollection<T> DynamicListOptions<T>();
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "A nested generic is the entire point here.")]
        ITypedOptionCollection<List<T>> ListOptions<T>();
        ITypedOptionCollection<T> ComposedOptions<T>();
    }
    /// <summary>
    /// A new concrete option type needs a new Visit overload here, and every implementation of this
    /// interface must then supply it.
    /// </summary>
    public interface IOptionVisitor
    {
        void Visit(BoolOption option);
        void Visit(ColorOption option);
        void Visit(DecimalOption option);
        void Visit(DoubleOption option);
        void Visit<T>(DropDownListOption<T> option);
        void Visit<T>(DynamicListOption<T> option);
        /// <summary>
        /// Only this overload constrains T to a value type.
        /// </summary>
        void Visit<T>(EnumOption<T> option) where T : struct;
        void Visit(FileOption option);
        void Visit(FloatOption option);
        void Visit(FolderOption option);
        void Visit(FontOption option);
        void Visit(Int16Option option);
        void Visit(Int32Option option);
        void Visit(Int64Option option);
        void Visit<T>(ListOption<T> option);
        void Visit(RegexStringOption option);
        void Visit(SecureStringOption option);
        void Visit(StringOption option);
        void Visit(ConnectionStringOption option);
        void Visit<T>(ComposedOption<T> option);
    }
}
