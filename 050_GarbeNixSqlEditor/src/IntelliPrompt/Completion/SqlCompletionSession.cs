/*
 * Runs a SQL completion popup. The constructor sorts the given items by text, adjusts the typed
 * characters, adds a substring matcher and, when high- and low-priority items are mixed, installs
 * a visible Suggested filter and a hidden All filter. As text changes, a typed word that fully
 * matches a low-priority item hidden by Suggested switches the popup to All and selects that item.
 * Placement shifts below an open smart tag, and commit invokes the supplied callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using ActiproSoftware.Text.RegularExpressions.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives;
using GarbeNix.Common.Helper;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.IntelliPrompt.SmartTag;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
	class SqlCompletionSession : CompletionSession
	{
		#region Fields (5)

		private readonly Action _onCompleted;
		private readonly CompletionFilter _suggestedFilter;
		private readonly CompletionFilter _allFilter;
		private IntelliPromptCompletionList _list;
		/// <summary>
		/// Kept apart so OnDocumentTextChanged can match typed text against exactly the items that
		/// the Suggested filter hides.
		/// </summary>
		private IList<ISqlCompletionItem> _lowPriorityItems = new List<ISqlCompletionItem>();
		/// <summary>
		/// This tiny height is added to computed placement rectangles. Reposition toggles it
		/// between 0 and 0.0001, so consecutive repositions produce rectangles that differ.
		/// </summary>
		private double _placementOffset = 0.0001;

		#endregion Fields

		#region Constructors (1)

		public SqlCompletionSession(IEnumerable<ISqlCompletionItem> listItems, Action onCompleted)
		{
			_onCompleted = onCompleted;

			var cc = AllowedCharacters;
			cc.Remove('(');
			cc.Add('@');
			cc.Add('#');
			cc.Add(' ');

			MatchOptions = CompletionMatchOptions.IsCaseInsensitive
						| CompletionMatchOptions.UseAcronyms
						| CompletionMatchOptions.UseShorthand;
			
			// Inserting at index 2 means the substring matcher is tried after the first two
			// matchers already in the list.
			ItemMatchers.Insert(2, new SubstringMatcher());

			bool hasPriority = false, hasNonPriority = false;
			foreach (var item in listItems.OrderBy(x => x.Text))
			{
				Items.Add(item);
				hasPriority |= item.IsHighPriority;
				hasNonPriority |= !item.IsHighPriority;
				if(!item.IsHighPriority)
					_lowPriorityItems.Add(item);
			}

			// Filters are created only when both priority kinds are present. Otherwise both filter
			// fields stay null, and OnDocumentTextChanged returns early.
			if (hasPriority && hasNonPriority)
			{
				// This predicate is true for low-priority items, while the All filter's predicate
				// is false for every item.
				_suggestedFilter = new CompletionFilter("IsHighPriority", (completionSession, item) => !((ISqlCompletionItem) item).IsHighPriority)
				{
                    DisplayMode = CompletionFilterDisplayMode.Expanded,
					IsActive = true,
					Content = "Suggested",
				};
				this.Filters.Add(_suggestedFilter);
				_allFilter = new CompletionFilter("All", (completionSession, item) => false)
				{
                    DisplayMode = CompletionFilterDisplayMode.Hidden,
					IsActive = false,
					Content = "All"
				};
				this.Filters.Add(_allFilter);

			}
		}

		#endregion Constructors

		#region _Protected Properties_ ()

		/// <summary>
		/// Gets or sets the placement rectangle of the popup.
		/// </summary>
		/// <value>The placement rectangle associated with the popup.</value>
		protected override Rect? PlacementRectangle
		{
			get
			{
				var ed = DocumentProperties.GetEditor(View);
				if(ed == null) 
					return base.PlacementRectangle;

				var smartTagSession = ed.IntelliPromptSession<ISmartTagSession>();
				if (smartTagSession != null && smartTagSession.IsOpen)
				{
					var rect = smartTagSession.Bounds;
					// When a smart tag is open, the popup moves down by the smart tag's height.
					// For example, Y=100 under a smart tag 20 high becomes Y=120.
					var ret = this.GetPlacementRectangle();
					if (rect != null && !rect.Value.IsEmpty)
					{
						ret.Y += rect.Value.Height;
						ret.Height += _placementOffset;
						return ret;
					}
				}

				// A base rectangle is returned unchanged; only the fallback rectangle gets the
				// offset.
				var r = base.PlacementRectangle;
				if (r.HasValue)
					return r.Value;

				var placementRectangle = this.GetPlacementRectangle();
				placementRectangle.Height += _placementOffset;
				return placementRectangle;
			}
		}
		
		#endregion Protected Properties

		public override void Reposition()
		{
			// The offset flips each call: 0.0001 becomes 0, and 0 becomes 0.0001.
			_placementOffset = (_placementOffset > 0) ? 0 : 0.0001;

			base.Reposition();
		}

		#region Public Properties (1)

		public bool AlwaysHandleCommitCharacter { get; set; }

		#endregion Public Properties

		#region _Protected Methods_ (4)

		protected override IntelliPromptCompletionList CreatePopupContent()
		{
			// The list is kept so ActivateAllFilter can reach the filter element of the created
			// popup.
			_list = base.CreatePopupContent();
			
		    return _list;
		}

		private void ActivateAllFilter()
		{
			// Expects a Border wrapping a ListBox. It searches from the last item for the one
			// whose Tag is the All filter and selects it, and does nothing if that structure is
			// absent.
			var border = _list.FilterElement as Border;
			if (border != null)
			{
				var listBox = border.Child as ListBox;
				if (listBox != null)
				{
                    for(var i = listBox.Items.Count - 1; i >= 0; i--)
					{

						var item = listBox.Items[i] as ListBoxItem;
						if (item != null && item.Tag == _allFilter)
						{
							listBox.SelectedItem = item;
							return;
						}
					}
				}
			}
		}

		protected override void OnCommitted(EventArgs e)
		{
			
			base.OnCommitted(e);
			// The callback runs only after the base commit handling has finished.
			_onCompleted.Raise();
		}

		protected override void OnDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
		{
			base.OnDocumentTextChanged(editor, e);
			// Acts only when both filters exist, Suggested is active, there is a selection and
			// text has been typed.
			if (_allFilter == null || _suggestedFilter == null)
				return;
			if (Selection == null || !_suggestedFilter.IsActive || string.IsNullOrEmpty(TypedText))
				return;
			// With a partial selection, each matcher runs against the low-priority items only. The
			// first full match activates All and becomes the selection.
			if (Selection.State == CompletionSelectionState.Partial)
			{
				foreach (var matcher in ItemMatchers)
				{
					var match = matcher.Match(this, _lowPriorityItems, TypedText, false);
					if (match != null && match.State == CompletionSelectionState.Full)
					{
						ActivateAllFilter();
						Selection = match;
						return;
					}
				}
			}
			else if (!Selection.Item.Text.StartsWith(TypedText, StringComparison.OrdinalIgnoreCase))
			{
				var match = _lowPriorityItems
					.FirstOrDefault(x => string.Equals(x.Text, TypedText, StringComparison.OrdinalIgnoreCase));
				if (match != null)
				{
					ActivateAllFilter();
					Selection = new CompletionSelection(match, CompletionSelectionState.Full);
				}
			}
		}

		#endregion _Protected Methods_


		#region _Nested Classes_ (1)

		private class SubstringMatcher : RegexCompletionItemMatcherBase
		{

			#region _Public Properties_ ()

		    public override string Key
		    {
		        get { return "SubstringMatcher"; }
		    }

			#endregion _Public Properties_

			#region _Protected Methods_ ()

			/// <summary>
			/// Gets a regular expression to use to perform matching for a specified text.
			/// </summary>
			/// <param name="text">The text to match.</param>
			/// <returns>A Regex that matches the text anywhere, ignoring case.</returns>
			protected override System.Text.RegularExpressions.Regex GetRegex(string text)
			{
				// Escape makes regex characters literal, so "a.b" matches only "a.b" and never
				// "axb".
				return new System.Text.RegularExpressions.Regex("(" + System.Text.RegularExpressions.Regex.Escape(text) + ")", System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);
			}

			#endregion _Protected Methods_
		}

		#endregion Nested Classes
	}
}
