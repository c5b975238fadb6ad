/*
 * Wraps ElementPropertyGrid in a XAML editor control through PropertyGridHost, forwards the grid's
 * CommitRequired event, and turns TryCommit's boolean into a validation result for the base
 * class's Commit.
 */
using System;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Options
{
	public partial class ElementPropertyGridEditorControl
	{
		private readonly ElementPropertyGrid _propertyGrid;

		public ElementPropertyGridEditorControl()
		{
			InitializeComponent();
			PropertyGridHost.Child = _propertyGrid = new ElementPropertyGrid();
			_propertyGrid.CommitRequired += OnCommitRequired;
		}

		private void OnCommitRequired( object sender, EventArgs e )
		{
			RaiseCommitRequired();
		}

		protected override void Commit( Action<IValidationResult> onComplete )
		{
			_propertyGrid.TryCommit( result =>
			{
				if ( result )
				{
					onComplete( ValidationResult.Valid );
				}
				else
				{
					// A false result, meaning the grid stayed in edit mode, becomes an invalid
					// result with a fixed message.
					onComplete( ValidationResult.Invalid( "Some elements not valid" ) );
				}
			} );
		}

		protected override void SetEditableParameters( IOptionGroup editableParameters )
		{
			_propertyGrid.SetEditableParameters( editableParameters );
		}
	}
}
