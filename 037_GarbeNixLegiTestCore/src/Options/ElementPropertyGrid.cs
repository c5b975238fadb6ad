/*
 * Hosts a validating Telerik property grid in a WinForms control and reduces its editing, edited,
 * value-changed and validated events to two events, EditingStarted and CommitRequired. Callers
 * load an option group with SetEditableParameters and later call TryCommit, which ends any open
 * edit and saves values only once the grid has left edit mode.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.PropertyGrid;
using Telerik.WinControls.UI;

namespace GarbeNix.LegiTest.Core.Options
{
	public class ElementPropertyGrid : UserControl
	{
		private ValidatingRadPropertyGrid _propertyGrid;

		/// <summary>
		/// Guards RaiseCommitRequired against re-entry: if a CommitRequired handler makes the grid
		/// raise another of its events, the nested raise is dropped instead of repeated.
		/// </summary>
		private bool _inValidatedHandler;

		public ElementPropertyGrid()
		{
			InitializeComponent();
			_propertyGrid.PropertyValidated += PropertyGridOnPropertyValidated;
			_propertyGrid.PropertyValueChanged += PropertyGridOnPropertyValueChanged;
			_propertyGrid.Editing += PropertyGridOnEditing;
			_propertyGrid.Edited += PropertyGridOnEdited;
		}

		private void PropertyGridOnEdited( object sender, PropertyGridItemEditedEventArgs propertyGridItemEditedEventArgs )
		{
			RaiseCommitRequired();
		}

		private void PropertyGridOnEditing( object sender, PropertyGridItemEditingEventArgs propertyGridItemEditingEventArgs )
		{
			EditingStarted.Raise( this );
		}

		private void PropertyGridOnPropertyValueChanged( object sender, PropertyGridItemValueChangedEventArgs propertyGridItemValueChangedEventArgs )
		{
			RaiseCommitRequired();
		}

		private void RaiseCommitRequired()
		{
			if ( _inValidatedHandler ) { return; }
			_inValidatedHandler = true;
			CommitRequired.Raise( this );
			_inValidatedHandler = false;
		}

		private void PropertyGridOnPropertyValidated( object sender, PropertyValidatedEventArgs propertyValidatedEventArgs )
		{
			RaiseCommitRequired();
		}

		public event EventHandler<EventArgs> CommitRequired;

		public event EventHandler<EventArgs> EditingStarted;

		/// <summary>
		/// Try to commit the changes made by the user.
		/// </summary>
		/// <remarks>
		/// Will not commit if some underlying property is in an error state.
		/// </remarks>
		/// <param name="onComplete"> The action to run when the commit is complete. Boolean value indicates success. </param>
		public void TryCommit( Action<bool> onComplete )
		{
			if ( _propertyGrid.IsEditing )
			{
				_propertyGrid.EndEdit();
			}

			// If the grid is still editing after EndEdit, the edit was not accepted, so values
			// stay unsaved and onComplete receives false.
			if ( _propertyGrid.IsEditing )
			{
				onComplete.Raise( false );
				return;
			}

			_propertyGrid.SaveValues();
			onComplete.Raise( true );
		}

		public void SetEditableParameters( IOptionGroup editableParameters )
		{
			// A null group clears and disables the grid, so no properties can be edited until a
			// group is set again.
			if ( editableParameters == null )
			{
				_propertyGrid.SelectedObject = null;
				_propertyGrid.Enabled = false;
				return;
			}
			_propertyGrid.SelectedObject = new object();
			var propertyStore = new ValidatingPropertyStore( new[] { editableParameters }, Handle );
			_propertyGrid.SelectedObject = propertyStore;
			// The group is looked up by the option group's title; when no group has that title,
			// the description is simply not set.
			var group = _propertyGrid.Groups[editableParameters.Title];
			if ( group != null )
			{
				group.Description = editableParameters.Description;
			}
			_propertyGrid.Enabled = true;
		}

		[SuppressMessage( "Microsoft.Reliability", "CA2000:Dispose objects before losing scope" )]
		private void InitializeComponent()
		{
			_propertyGrid = new ValidatingRadPropertyGrid();
			( (System.ComponentModel.ISupportInitialize)( _propertyGrid ) ).BeginInit();
			SuspendLayout();

			_propertyGrid.Dock = DockStyle.Fill;
			_propertyGrid.Font = new System.Drawing.Font( "Segoe UI", 11F );
			_propertyGrid.Location = new System.Drawing.Point( 0, 0 );
			_propertyGrid.Name = "_leftHandPropertyGrid";
			_propertyGrid.PropertySort = PropertySort.CategorizedAlphabetical;
			_propertyGrid.Size = new System.Drawing.Size( 814, 485 );
			_propertyGrid.SortOrder = SortOrder.Ascending;
			_propertyGrid.TabIndex = 2;
			AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = System.Drawing.Color.White;
			ClientSize = new System.Drawing.Size( 814, 485 );
			Controls.Add( _propertyGrid );
			Name = "CarbonPropertyGrid";
			( (System.ComponentModel.ISupportInitialize)( _propertyGrid ) ).EndInit();
			ResumeLayout( false );
		}
	}
}
