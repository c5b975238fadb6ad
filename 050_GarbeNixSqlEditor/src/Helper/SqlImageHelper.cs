/*
 * Keeps one index-addressed table of IntelliPrompt images and turns token word types, refactoring
 * types and database object subclasses into positions in it. The static constructor fills the
 * table in three blocks: token-word images from 0, refactoring images from RefactoringIndexOffset,
 * and one image per DatabaseObjectSubClass value from SubClassImageIndexOffset. Callers use the
 * index-based getters to fetch bitmaps, controls or image source providers. The integers it hands
 * out are the same numbers TipBuilder puts into img src attributes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using Garvibex.SchemaEngine.Attributes;
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.Helper
{
    public static class SqlImageHelper
    {
        /// <summary>
        /// Each entry wraps a lambda that produces the bitmap, not the bitmap itself; entry 0 is
        /// the blank image, which unmapped word types fall back to.
        /// </summary>
        private static readonly IList<DeferredImage> Images;
        /// <summary>
        /// Start of the subclass block, 38 with the current table, since 28 token-word and 10
        /// refactoring entries come before it.
        /// </summary>
        private static readonly int SubClassImageIndexOffset;
        /// <summary>
        /// Start of the refactoring block, 28 with the current table, because the token-word block
        /// holds entries 0 to 27.
        /// </summary>
        private static readonly int RefactoringIndexOffset;

        /// <summary>
        /// The numbers are positions in the token-word block of Images. For example, Variable maps
        /// to 3, the Variable image, and SystemVariable maps to 4. Keyword and ReservedWord share
        /// image 1, and Function and BuiltInFunction share image 2.
        /// </summary>
        private static readonly Dictionary<TokenWordType, int> ImageIndexes = new Dictionary<TokenWordType, int>()
                                                       {
                                                           { TokenWordType.Keyword, 1 },
                                                           { TokenWordType.ReservedWord, 1 },
                                                           { TokenWordType.SystemVariable, 4 },
                                                           { TokenWordType.Variable, 3 },
                                                           { TokenWordType.LockHint, 5 },
                                                           { TokenWordType.Option, 6 },
                                                           { TokenWordType.CteReference, 7 },
                                                           { TokenWordType.InsertTargetColumnsList, 8 },
                                                           { TokenWordType.DbccKeyword, 9 },
                                                           { TokenWordType.Property, 10 },
                                                           { TokenWordType.Value, 11 },
                                                           { TokenWordType.UpdateColumn, 12 },
                                                           { TokenWordType.SubQuery, 13 },
                                                           { TokenWordType.ClrMethod, 14 },
                                                           { TokenWordType.ClrProperty, 15 },
                                                           { TokenWordType.IndexOption, 16 },
                                                           { TokenWordType.UnresolvedColumn, 17 },
                                                           { TokenWordType.AmbiguousColumn, 18 },
                                                           { TokenWordType.UnknownIdentifier, 19 },
                                                           { TokenWordType.AllColumns, 20 },
                                                           { TokenWordType.Alias, 21 },
                                                           { TokenWordType.Operator, 22 },
                                                           { TokenWordType.TempTable, 23 },
                                                           { TokenWordType.TableVariable, 24 },
                                                           { TokenWordType.Snippet, 25 },
                                                           { TokenWordType.Shortcut, 26 },
                                                           { TokenWordType.MergeInsertColumnsClause, 27 },
                                                           { TokenWordType.Function, 2 },
                                                           { TokenWordType.BuiltInFunction, 2 }
                                                       };

        /// <summary>
        /// Returns null when the index is out of range or the deferred image yields null; otherwise
        /// the Image control is sized to the bitmap's pixel height and width.
        /// </summary>
        public static Image GetImageControl(int index)
        {
            BitmapImage image = GetImage(index);
            if (image == null)
                return null;

            return new Image { Source = image, Height = image.PixelHeight, Width = image.PixelWidth };
        }

        /// <summary>
        /// True exactly for 0 through Images.Count - 1, the same range that GetImage and
        /// GetDeferredImage accept.
        /// </summary>
        public static bool IsValidIndex(int index)
        {
            return index >= 0 && index < Images.Count;
        }

        /// <summary>
        /// An out-of-range index, negative or too large, gives null rather than an exception.
        /// </summary>
        public static BitmapImage GetImage(int index)
        {
            if (index < 0 || index >= Images.Count)
                return null;

            return Images[index].GetImage();
        }

        /// <summary>
        /// Hands back the wrapper without producing the bitmap; the result is null for an
        /// out-of-range index.
        /// </summary>
        public static DeferredImage GetDeferredImage(int index)
        {
            return index < 0 || index >= Images.Count ? null : Images[index];
        }

        /// <summary>
        /// Order of the Add calls is the index contract: GetImageIndex adds an enum's integer value
        /// to a block offset. For that to work, each block must list its images in the same order
        /// as the values it serves.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Not complex")]
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Much clearer")]
        static SqlImageHelper()
        {
            Images = new List<DeferredImage>();
            // We want to use the Blank index as 0
            Images.Add(new DeferredImage(() => MemberLists.Blank)); // 0
            Images.Add(new DeferredImage(() => MemberLists.Keyword));
            Images.Add(new DeferredImage(() => MemberLists.BuiltInFunction));
            Images.Add(new DeferredImage(() => MemberLists.Variable));
            Images.Add(new DeferredImage(() => MemberLists.SystemVariable));
            Images.Add(new DeferredImage(() => MemberLists.LockHint));
            Images.Add(new DeferredImage(() => MemberLists.Option));
            Images.Add(new DeferredImage(() => MemberLists.CTEReference));
            Images.Add(new DeferredImage(() => MemberLists.TableInsert));
            Images.Add(new DeferredImage(() => MemberLists.DBCCKeyword));
            Images.Add(new DeferredImage(() => MemberLists.GenericProperty));
            Images.Add(new DeferredImage(() => MemberLists.Value));
            Images.Add(new DeferredImage(() => MemberLists.TableUpdate));
            Images.Add(new DeferredImage(() => MemberLists.SubQuery));
            Images.Add(new DeferredImage(() => MemberLists.CLRMethod));
            Images.Add(new DeferredImage(() => MemberLists.CLRProperty));
            Images.Add(new DeferredImage(() => MemberLists.IndexOption));
            Images.Add(new DeferredImage(() => MemberLists.UnresolvedColumn));
            Images.Add(new DeferredImage(() => MemberLists.AmbiguousColumn));
            Images.Add(new DeferredImage(() => MemberLists.UnknownIdentifier));
            Images.Add(new DeferredImage(() => MemberLists.AllColumns));
            Images.Add(new DeferredImage(() => MemberLists.Alias));
            Images.Add(new DeferredImage(() => MemberLists.Operator));
            Images.Add(new DeferredImage(() => MemberLists.TempTable));
            Images.Add(new DeferredImage(() => MemberLists.TableVariable));
            Images.Add(new DeferredImage(() => MemberLists.Snippet));
            Images.Add(new DeferredImage(() => MemberLists.Shortcut));
            Images.Add(new DeferredImage(() => MemberLists.MergeTargetColumn));
            // Recorded after the 28 token-word entries, so with the current list the refactoring
            // block starts at 28.
            RefactoringIndexOffset = Images.Count;
            // These match the elements in the RefactoringType list
            Images.Add(new DeferredImage(() => MemberLists.ExpandWildcards));
            Images.Add(new DeferredImage(() => MemberLists.RefactoredGlyph));
            Images.Add(new DeferredImage(() => MemberLists.ResolveSynonym));
            Images.Add(new DeferredImage(() => MemberLists.UnresolvedColumn));
            Images.Add(new DeferredImage(() => MemberLists.AmbiguousColumn));
            Images.Add(new DeferredImage(() => MemberLists.TempTable));
            Images.Add(new DeferredImage(() => MemberLists.RenameVariable));
            Images.Add(new DeferredImage(() => MemberLists.RenameAlias));
            Images.Add(new DeferredImage(() => MemberLists.RenameCTE));
            Images.Add(new DeferredImage(() => MemberLists.SubQuery));
            // Recorded after the ten refactoring entries, so subclass images start at 38. A
            // subclass with integer value 5 then maps to 43.
            SubClassImageIndexOffset = Images.Count;
            foreach (DatabaseObjectSubClass dosc in Enum.GetValues(typeof(DatabaseObjectSubClass)))
            {
                // A copy made on each pass, so every lambda captures its own subclass value and
                // not the loop variable.
                var subClass = dosc;
                Images.Add(new DeferredImage(() => EnumerationIconArbitrator.GetIconForDatabaseObjectSubClass(subClass)));
            }
        }

        /// <summary>
        /// Indexes Images directly. Unlike GetImage, an index past the end throws from the list
        /// indexer instead of returning null.
        /// </summary>
        public static IImageSourceProvider GetImageSourceProvider(DatabaseObjectSubClass subclass)
        {
            return new DeferredImageSourceProvider(Images[GetImageIndex(subclass)]);
        }
        public static IImageSourceProvider GetImageSourceProvider(TokenWordType wordType)
        {
            return new DeferredImageSourceProvider(Images[GetImageIndex(wordType)]);
        }
        /// <summary>
        /// Adds the enum's integer value to the block start, so a type with value 2 gives 28 + 2 =
        /// 30, the third refactoring image.
        /// </summary>
        public static int GetImageIndex(RefactoringType type)
        {
            return (int)type + RefactoringIndexOffset;
        }
        /// <summary>
        /// This lines up with the subclass block only when the enum's values run 0, 1, 2 and so on
        /// without gaps, because entries were added in Enum.GetValues order.
        /// </summary>
        public static int GetImageIndex(DatabaseObjectSubClass subclass)
        {
            return (int)subclass + SubClassImageIndexOffset;
        }
        public static int GetImageIndex(TokenWordType wordType)
        {
            int imageIndex;
            // Unmapped word types give 0, the blank image, so the result is always a valid index.
            return ImageIndexes.TryGetValue(wordType, out imageIndex)
                       ? imageIndex
                       : 0;
        }
    }
}
