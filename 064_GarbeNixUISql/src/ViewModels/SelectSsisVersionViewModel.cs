/*
 * Holds the SQL Server versions offered for SSIS and the chosen one, fed by Messenger messages
 * registered under this instance's token. Each posted-versions message replaces the list and
 * selects its first entry. An UnloadedMessage triggers Cleanup, which unregisters the
 * posted-versions handler and marks the instance cleared.
 */
namespace GarbeNix.UI.Sql.ViewModels
{
	using GalaSoft.MvvmLight.Messaging;
	using GarbeNix.Common.Enums;
	using GarbeNix.Common.Messages;
	using System.Collections.ObjectModel;
	using System.Linq;

	public class SelectSsisVersionViewModel : AlsavioViewModelBase
	{
		public const string SelectedSsisVersionPropertyName = "SelectedSsisVersion";

		private SqlServerVersion _selectedSsisVersion;

		public SelectSsisVersionViewModel()
		{
			this.AvailableSsisVersions = new ObservableCollection<SqlServerVersion>();

			Messenger.Default.Register<UnloadedMessage>(this, this.InstanceId, x => this.Cleanup());

			Messenger.Default.Register<AvailableSqlServerVersionsPostedMessage>(
				this,
				this.InstanceId,
				posted =>
				{
					// Clearing first makes each post replace the list rather than append to it.
					this.AvailableSsisVersions.Clear();

					posted.AvailableSqlServerVersions.ToList().ForEach(this.AvailableSsisVersions.Add);

					// An empty post leaves the list empty and FirstOrDefault yields the enum's
					// default value.
					this.SelectedSsisVersion = this.AvailableSsisVersions.FirstOrDefault();
				});
		}

		public ObservableCollection<SqlServerVersion> AvailableSsisVersions { get; private set; }

		public SqlServerVersion SelectedSsisVersion
		{
			get
			{
				return this._selectedSsisVersion;
			}

			set
			{
				if (this._selectedSsisVersion == value)
				{
					return;
				}

				var oldValue = this._selectedSsisVersion;
				this._selectedSsisVersion = value;
				// The false argument raises the change only to bindings, without broadcasting a
				// PropertyChangedMessage.
				this.RaisePropertyChanged(SelectedSsisVersionPropertyName, oldValue, value, false);
			}
		}

		public override void Cleanup()
		{
			base.Cleanup();

			// Only the posted-versions handler for this token is unregistered here.
			Messenger.Default.Unregister<AvailableSqlServerVersionsPostedMessage>(this, this.InstanceId);
			this.IsCleared = true;
		}
	}
}
