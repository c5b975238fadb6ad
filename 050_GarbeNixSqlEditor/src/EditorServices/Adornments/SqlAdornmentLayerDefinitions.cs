/*
 * Binds five adornment layers to one editor view and groups them so callers can clear every layer,
 * or only the refactoring-related ones. The layer definitions are static and shared by every
 * instance, and each instance wraps them in managers for its own view. Four layers are ordered
 * after the built-in squiggle layer, and the unused-items layer after the text foreground layer.
 * AllLayers and RefactoringLayers are iterators, so they read the manager properties again each
 * time they are enumerated.
 */
using System;
using System.Collections.Generic;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Adornments;

namespace GarbeNix.SqlEditor.EditorServices.Adornments
{
    public class SqlAdornmentLayerDefinitions : ISqlAdornmentLayerDefinitions
    {
        #region layers and resources!

        /// <summary>
        /// Each manager is set only in the constructor, so the properties are non-null for the
        /// lifetime of an instance.
        /// </summary>
        public ITextRangeAdornmentLayerManager ColumnDataSources { get; private set; }
        public ITextRangeAdornmentLayerManager ColumnSources { get; private set; }
        public ITextRangeAdornmentLayerManager Errors { get; private set; }
        public ITextRangeAdornmentLayerManager UnusedItems { get; private set; }
        public ITextRangeAdornmentLayerManager AutoErrors { get; private set; }


        /// <summary>
        /// The string keys identify the layers, so each of the five definitions uses a different
        /// key.
        /// </summary>
        static readonly AdornmentLayerDefinition ColumnDataSourcesLayer =
            new AdornmentLayerDefinition("GarbeNix.ColumnDataSources",
                new[] { new Ordering(AdornmentLayerDefinitions.Squiggle.Key, OrderPlacement.After), });


        static readonly AdornmentLayerDefinition ColumnSourcesLayer =
            new AdornmentLayerDefinition("GarbeNix.ColumnSources",
                new[] { new Ordering(AdornmentLayerDefinitions.Squiggle.Key, OrderPlacement.After) });

        static readonly AdornmentLayerDefinition ErrorsLayer =
            new AdornmentLayerDefinition("GarbeNix.Errors",
                new[] { new Ordering(AdornmentLayerDefinitions.Squiggle.Key, OrderPlacement.After), });


        /// <summary>
        /// This is the only layer ordered relative to the text foreground rather than the squiggle
        /// layer.
        /// </summary>
        static readonly AdornmentLayerDefinition UnusedItemsLayer =
            new AdornmentLayerDefinition("GarbeNix.UnusedItems",
                new[] { new Ordering(AdornmentLayerDefinitions.TextForeground.Key, OrderPlacement.After), });


        static readonly AdornmentLayerDefinition AutoErrorsLayer =
    new AdornmentLayerDefinition("GarbeNix.AutoErrors",
        new[] { new Ordering(AdornmentLayerDefinitions.Squiggle.Key, OrderPlacement.After), });

        #endregion





        /// <summary>
        /// Yields all five managers in a fixed order that ClearAllLayers follows.
        /// </summary>
        public IEnumerable<ITextRangeAdornmentLayerManager> AllLayers
        {
            get
            {
                // Handles order.
                yield return ColumnDataSources;
                yield return ColumnSources;
                yield return AutoErrors;
                yield return Errors;
                yield return UnusedItems;
            }
        }

        /// <summary>
        /// Yields a subset of the layers that leaves out Errors and UnusedItems, so clearing
        /// refactoring results does not remove error or unused-item adornments.
        /// </summary>
        public IEnumerable<ITextRangeAdornmentLayerManager> RefactoringLayers
        {
            get
            {
                // Handles order.
                yield return ColumnDataSources;
                yield return ColumnSources;
                yield return AutoErrors;
            }
        }

        public SqlAdornmentLayerDefinitions(IEditorView editorView)
        {


            // Every manager gets the same view, which ties the whole set of layers to that one
            // editor.
            ColumnDataSources = new TextRangeAdornmentLayerManager(editorView, ColumnDataSourcesLayer);
            ColumnSources = new TextRangeAdornmentLayerManager(editorView, ColumnSourcesLayer);
            Errors = new TextRangeAdornmentLayerManager(editorView, ErrorsLayer);
            AutoErrors = new TextRangeAdornmentLayerManager(editorView, AutoErrorsLayer);
            UnusedItems = new TextRangeAdornmentLayerManager(editorView, UnusedItemsLayer);
        }

        public void ClearRefactoringLayers()
        {
            foreach (var layer in RefactoringLayers)
            {
                layer.Clear();
            }
        }

        public void ClearAllLayers()
        {
            foreach (var layer in AllLayers)
            {
                layer.Clear();
            }
        }

        /// <summary>
        /// This function takes a manager reference and clears it
        /// </summary>
        public void Clear(ITextRangeAdornmentLayerManager manager)
        {
            if (manager == null) throw new ArgumentNullException("manager");
            manager.Clear();
        }

        /// <summary>
        /// This function takes a manager reference, clears it, and gives it back
        /// </summary>
        public ITextRangeAdornmentLayerManager GetCleanManager(ITextRangeAdornmentLayerManager manager)
        {
            if (manager == null) throw new ArgumentNullException("manager");
            manager.Clear();
            return manager;
        }
    }
}
