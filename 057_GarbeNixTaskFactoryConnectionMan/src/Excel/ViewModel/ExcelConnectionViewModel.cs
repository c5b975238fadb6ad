/*
 * Backs the Excel connection dialog: it reads the file path from the connection manager's inner
 * Excel object and lets the user pick an .xlsx file through the dialog service. On save it
 * validates the path, writes it to the connection manager's FilePath property and raises
 * RequestClose.
 */
using System;
using System.Linq.Expressions;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.Excel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ViewModel
{
    public class ExcelConnectionViewModel : ViewModelBase
    {
		private readonly ConnectionManager _connectionManager;
		private readonly ITfDialogService _dialogService;
		private RelayCommand _closeCommand;

		public event Action RequestClose;

		/// <summary>
		/// Initializes a new instance of the ExcelConnectionViewModel class.
		/// </summary>
		public ExcelConnectionViewModel(ConnectionManager connectionManager, ITfDialogService dialogService)
		{
			// Both arguments are required; a null one throws before any command or property is set
			// up.
			if (connectionManager == null)
			{
				throw new ArgumentNullException(nameof(connectionManager));
			}

			if (dialogService == null)
			{
				throw new ArgumentNullException(nameof(dialogService));
			}

			this._connectionManager = connectionManager;
			this._dialogService = dialogService;

			this.SaveCommand = new RelayCommand(this.Save);
			this.ChooseFileCommand = new RelayCommand<string>(this.ChooseFile);

			this.LoadProperties(connectionManager);
		}

		public void ChooseFile(string currentPath)
		{
			//open a file dialog to choose a file path
			string path = this.ChooseFilePath(currentPath);
			this.FilePath = path;
		}

		private string ChooseFilePath(string currentPath, bool checkIfFileExists = true)
		{
			//open a file dialog to choose a file path
			string filePath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

			// The dialog starts in the user's Personal folder unless a path is already set, in
			// which case it opens in that path's directory.
			if (!string.IsNullOrEmpty(currentPath))
			{
				filePath = System.IO.Path.GetDirectoryName(currentPath);
			}

			string selectedFile = this._dialogService.OpenFileDialog("XLSX Files (*.xlsx)|*.xlsx*", filePath, checkIfFileExists);
			// An empty result from the dialog keeps the current path, so cancelling changes
			// nothing; ChooseFile still assigns it and raises a change notification.
			if (string.IsNullOrEmpty(selectedFile))
			{
				return currentPath;
			}
			return selectedFile;
		}

		private void LoadProperties(ConnectionManager connectionManager)
		{
			var innerConnectionManager = connectionManager.InnerObject as ExcelConnectionManager;

			if (innerConnectionManager == null)
			{
				return;
			}

			// Writes the backing field directly, so no change notification is raised while
			// constructing; if the inner object is not an Excel connection manager, FilePath stays
			// null.
			this._filePath = innerConnectionManager.FilePath;
		}

		private string _filePath;
		public string FilePath
		{
			get { return this._filePath; }
			set
			{
				this._filePath = value;
				this.RaisePropertyChanged(() => this.FilePath);
			}
		}

		public ICommand SaveCommand { get; private set; }

		private string Validate()
		{
			var message = string.Empty;
			if (string.IsNullOrEmpty(this.FilePath))
			{
				message += "Please choose a file path.\n";
			}

			return message;
		}

		private void Save()
		{
			try
			{
				string validationResults = this.Validate();
				if (!string.IsNullOrEmpty(validationResults))
				{
					this._dialogService.ShowMessage(validationResults, "Validation failed.");
					return;
				}

				this._connectionManager.Properties["FilePath"].SetValue(this._connectionManager, this.FilePath);

				// Raised only after the property is set, so a failed SetValue jumps to the catch,
				// shows the error and leaves the window open.
				this.RequestClose?.Invoke();
			}
			catch (Exception ex)
			{
				this._dialogService.ShowMessage(ex.Message, "Could not save. Error occurred.");
			}
		}

		public RelayCommand<string> ChooseFileCommand { get; private set; }

		#region Close Commands

		public ICommand CloseCommand
		{
			get { return this._closeCommand ?? (this._closeCommand = new RelayCommand(this.Close, this.CanClose)); }
		}

		/// <summary>
		/// Raises the same RequestClose event that Save raises after storing the path.
		/// </summary>
		public virtual void Close()
		{
			this.RequestClose?.Invoke();
		}

		public virtual bool CanClose()
		{
			return true;
		}

		#endregion
	}
}
