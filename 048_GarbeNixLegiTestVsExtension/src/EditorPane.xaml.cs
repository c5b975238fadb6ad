/*
 * Hosts a test-suite designer as a Visual Studio document window and implements the shell's
 * persistence, file-change, backup, status-bar and toolbox contracts around it. Load deserializes
 * the file, sets the read-only state from the file attribute and the caller's flag, records the
 * path, subscribes to file-change notifications and hands the suite to the designer. Save commits
 * pending element edits, writes the suite and clears the dirty state. Designer events drive the
 * rest: suite changes mark the document dirty and notify the running document table, selection
 * changes fill the element editor tool window, and focus starts a timer that refreshes the status
 * bar. Outside edits to the file arrive through FilesChanged, which starts a one-second timer
 * whose tick asks the user whether to reload, while _fileName, _isDirty, _ignoreFileChangeLevel
 * and _vsFileChangeCookie are the state these paths share.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.Design;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
// Mono's System.Core has no System.Management.Instrumentation.InstanceNotFoundException.
using InstanceNotFoundException = System.InvalidOperationException;
using System.Runtime.InteropServices;
using System.Windows;
using EnvDTE;
using EnvDTE80;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TextManager.Interop;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Events;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.VsExtension.Messages;
using GarbeNix.LegiTest.VsExtension.Helper;
using GarbeNix.LegiTest.VsExtension.Views;
using IDataObject = Microsoft.VisualStudio.OLE.Interop.IDataObject;
using SelectionContainer = Microsoft.VisualStudio.Shell.SelectionContainer;

namespace GarbeNix.LegiTest.VsExtension
{
	/// <summary>
	/// Represents an instance of the editor which is hosted inside Visual Studio
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Reviewed")]
	[ComVisible(true)]
	[ComSourceInterfaces(typeof(IVsTextViewEvents))]
	[ExcludeFromCodeCoverage]
	public sealed class EditorPane : WindowPane, IVsPersistDocData, IPersistFileFormat, IPersist, IVsFileChangeEvents, IVsDocDataFileChangeControl, IVsFileBackup, IVsStatusbarUser, IExtensibleObject, IVsToolboxUser
	{
		#region LocalVariables
		private const uint MyFormat = 0;
		private VsExtensionPackage _package;

		/// <summary>
		/// Empty until a path is set by Load, Save or RenameDocData; NotifyDocChanged treats an
		/// empty name as not yet loaded and does nothing.
		/// </summary>
		private string _fileName = string.Empty;
		/// <summary>
		/// Set by OnTestSuiteChanged; cleared by Load, InitNew, a remembered Save, and by
		/// NotifyDocChanged when the suite itself reports it is not dirty.
		/// </summary>
		private bool _isDirty;
		/// <summary>
		/// True only while Load runs, so IsDirty reports a clean document even if assigning the
		/// suite raises change events.
		/// </summary>
		private bool _isLoading;
		private SelectionContainer _selectionContainer;
		private ITrackSelection _trackSel;

		/// <summary>
		/// Fetched lazily by SetFileChangeNotification and SuspendFileChangeNotification; both do
		/// nothing while the service is unavailable.
		/// </summary>
		private IVsFileChangeEx _vsFileChangeEx;
		/// <summary>
		/// Keeps FilesChanged from starting a second reload-prompt timer while one is pending;
		/// OnFileChangeEvent clears it after the prompt.
		/// </summary>
		private bool _fileChangedTimerSet;
		/// <summary>
		/// Nesting count kept by IgnoreFileChanges; FilesChanged drops every notification while it
		/// is above zero.
		/// </summary>
		private int _ignoreFileChangeLevel;
		/// <summary>
		/// Zero means no subscription, so SetFileChangeNotification subscribes only when this is
		/// zero and unsubscribes only when it is not.
		/// </summary>
		private uint _vsFileChangeCookie;
		private System.Windows.Forms.Timer _fileChangeTrigger = new System.Windows.Forms.Timer();
		private System.Windows.Forms.Timer _fnfStatusbarTrigger = new System.Windows.Forms.Timer();

		private IExtensibleObjectSite _extensibleObjectSite;
		private TestSuiteDesigner _testSuiteDesigner;
		/// <summary>
		/// After the element editor has been shown once, later selections show it again only when
		/// the event asks for ForceShow.
		/// </summary>
		private bool _elementEditorShown;
		private IVsUserContext _userContext;
		/// <summary>
		/// Starts true; a successful Save or BackupFile clears it and every SetReadOnly call sets
		/// it again.
		/// </summary>
		private bool _backupObsolete = true;
		#endregion
		#region Constructor

		/// <summary>
		/// Standard constructor for the editor.
		/// </summary>
		/// <param name="package">The parent package</param>
		public EditorPane(VsExtensionPackage package)
			: base(null)
		{
			// Checked before PrivateInit, so a null package leaves no partly set up state.
			if (package == null)
				throw new ArgumentNullException("package");

			PrivateInit(package);
		}

		private void PrivateInit(VsExtensionPackage package)
		{
			_package = package;
			_isLoading = false;

			_trackSel = null;
			System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = false;

			// The single EditorProperties object is both the selectable and the selected list, so
			// each OnSelectChange with _selectionContainer puts it in the Properties window.
			var selectableObjectList = new ArrayList {new EditorProperties(this)};
			_selectionContainer = new SelectionContainer(true, false)
			{
				SelectableObjects = selectableObjectList,
				SelectedObjects = selectableObjectList
			};

			var uiCulture = CultureInfo.CurrentUICulture;
			var componentResourceManager = new ComponentResourceManager(typeof(EditorPane));
			// The designer becomes the pane content; SetReadOnly later toggles IsEnabled on this
			// content when it is a UserControl.
			Content = _testSuiteDesigner = new TestSuiteDesigner();
			componentResourceManager.ApplyResources(Content, "Content", uiCulture);
			// These four handlers are detached again in IVsPersistDocData.Close, so a handler
			// added here must also be removed there.
			_testSuiteDesigner.GotFocus += OnGotFocus;
			_testSuiteDesigner.InstantiableComponentSelectionChanged += OnEditableElementEditableElementSelectionChanged;
			_testSuiteDesigner.TestSuiteChanged += this.OnTestSuiteChanged;
			_testSuiteDesigner.RunTestSuiteTests += OnRunTestSuiteTests;

			Messenger.Default.Register<ShowToolboxMessage>(this, OnShowToolbox);

			// Without the monitor service _userContext stays null, and OnGotFocus then hands null
			// to the selection-tracking service.
			var monitorUserContext = Package.GetGlobalService(typeof(SVsMonitorUserContext)) as IVsMonitorUserContext;
			if (monitorUserContext != null)
			{
				monitorUserContext.CreateEmptyContext(out _userContext);
				// Added an attribute for the context.
				_userContext.AddAttribute(VSUSERCONTEXTATTRIBUTEUSAGE.VSUC_Usage_LookupF1, "keyword", "GarbeNix.LegiTest.Help");
			}

			this.SetupCommands();
		}

		/// <summary>
		/// Tries each command name in order and stops at the first that does not throw
		/// COMException; for example, if TestExplorer.RunAllTests throws, RunAllTestsInSolution is
		/// tried next. When all four throw, nothing is reported, and any other exception type
		/// propagates.
		/// </summary>
		private static void OnRunTestSuiteTests(object sender, RunTestSuiteTestsEventArgs e)
		{
			if (e == null)
				return;

			var dte = Package.GetGlobalService(typeof(DTE)) as DTE;
			if (dte == null)
			{
				throw new InstanceNotFoundException("The DTE service could not be created.");
			}

			var success = false;
			var commands = new[] { "TestExplorer.RunAllTests", "RunAllTestsInSolution", "ReSharper_UnitTestSession_RunAllTestsInSession", "dotCover_UnitTestSession_RunAllTestsInSession" };
			for (var i = 0; !success && i < commands.Length; i++)
			{
				try
				{
					dte.ExecuteCommand(commands[i], "");
					success = true;
				}
				catch (COMException)
				{
					success = false;
				}
			}
		}

		/// <summary>
		/// The flag is set before NotifyDocChanged, which may reset it when the revalidated suite
		/// reports that it is not dirty.
		/// </summary>
		private void OnTestSuiteChanged(object sender, EventArgs e)
		{
			_isDirty = true;
			this._testSuiteDesigner?.TestSuite?.Revalidate();
			this.NotifyDocChanged();
		}
		#endregion

		/// <summary>
		/// Retrieves the full path for this designer's document, this is typically the full path of the designer's document.
		/// </summary>
		public string FileName
		{
			get { return _fileName; }
		}

		/// <summary>
		/// Indicates that any cached data is different than the persistent data of the object.
		/// </summary>
		public bool DataChanged
		{
			get
			{
				return _isDirty;
			}
		}

		#region Properties
		/// <summary>
		/// Caches the service on first use; when GetService returns null, the lookup is retried on
		/// the next access.
		/// </summary>
		private ITrackSelection TrackSelection
		{
			get
			{
				return _trackSel ?? (_trackSel = (ITrackSelection) GetService(typeof (ITrackSelection)));
			}
		}
		#endregion

		#region Dispose
		/// <summary>
		/// Free Resources
		/// </summary>
		~EditorPane()
		{
			// The finalizer passes false, so only the base cleanup in the finally block runs.
			Dispose(false);
		}

		/// <summary>
		/// Free Resources
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA1816:CallGCSuppressFinalizeCorrectly", Justification = "Reviewed")]
		protected override void Dispose(bool disposing)
		{
			// The finally block lets the base pane clean up even when the managed cleanup above
			// throws.
			try
			{
				if (disposing)
				{
					if (_fileChangeTrigger != null)
					{
						_fileChangeTrigger.Dispose();
						_fileChangeTrigger = null;
					}

					if (_fnfStatusbarTrigger != null)
					{
						_fnfStatusbarTrigger.Dispose();
						_fnfStatusbarTrigger = null;
					}
					// Unsubscribes through the stored cookie; the file name argument is only used
					// when subscribing.
					SetFileChangeNotification(null, false);
					if (_fileChangeTrigger != null)
					{
						_fileChangeTrigger.Dispose();
						_fileChangeTrigger = null;
					}

					if (_extensibleObjectSite != null)
					{
						// Tells the automation site that this object is gone; the site was stored
						// by GetAutomationObject.
						_extensibleObjectSite.NotifyDelete(this);
						_extensibleObjectSite = null;
					}

					GC.SuppressFinalize(this);
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		#endregion

		#region Methods

		/// <summary>
		/// Returns this pane when the name is null, empty or "Document" (case-insensitive) and
		/// remembers the site so Dispose can notify it; any other name yields null and leaves the
		/// stored site unchanged.
		/// </summary>
		void IExtensibleObject.GetAutomationObject(string name, IExtensibleObjectSite pParent, out object ppDisp)
		{

			if (!string.IsNullOrEmpty(name) && !name.Equals("Document", StringComparison.CurrentCultureIgnoreCase))
			{
				ppDisp = null;
				return;
			}

			ppDisp = this;
			_extensibleObjectSite = pParent;
		}

		/// <summary>
		/// Notify VS of state changes in EditorWindow
		/// </summary>
		private void NotifyDocChanged()
		{
			// Do not notify if we are not yet sited, or 
			// if we are being destroyed
			if (_fileName.Length == 0)
				return;

			// If the TestSuite does not mark itself as Dirty, then we do not need to notify a change
			if (this._testSuiteDesigner?.TestSuite != null && (this._testSuiteDesigner.TestSuite.IsDirty == false))
			{
				// The suite's own IsDirty wins here: if the suite reports clean, the pane flag is
				// reset as well and the running document table is not told.
				this._isDirty = false;
				return;
			}


			var service = (IVsRunningDocumentTable) GetService(typeof (SVsRunningDocumentTable));
			if (service == null) return; //Skip out if we cant get running doc table

			var pUnkDocData = IntPtr.Zero;
			try
			{
				uint cookie;
				uint flags;
				IVsHierarchy hierarchy;
				// A read lock is taken to obtain the document cookie; the call also returns a
				// doc-data pointer, which the finally block releases.
				var hr = service.FindAndLockDocument((uint) _VSRDTFLAGS.RDT_ReadLock, _fileName, out hierarchy, out flags, out pUnkDocData, out cookie);
				ErrorHandler.ThrowOnFailure(hr);

				// The notification result is checked only after the unlock, so the read lock is
				// released before a failed notification throws.
				hr = service.NotifyDocumentChanged(cookie, (uint) __VSRDTATTRIB.RDTA_MkDocument);
				ErrorHandler.ThrowOnFailure(service.UnlockDocument((uint) _VSRDTFLAGS.RDT_ReadLock, cookie));
				ErrorHandler.ThrowOnFailure(hr);
			}

			finally
			{
				// Releases the doc-data pointer even when one of the calls above threw.
				if (pUnkDocData != IntPtr.Zero)
					Marshal.Release(pUnkDocData);
			}
		}

		/// <summary>
		/// Raised when TestSuiteEditor.OnSelectedInstantiableComponentChange
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnEditableElementEditableElementSelectionChanged(object sender, InstantiableComponentSelectionChangedEventArgs e)
		{
			if (e == null)
				return;

			// Refreshes the status-bar position, then finds the element editor tool window,
			// creating it if needed; a missing window, wrong type or missing frame throws
			// NotSupportedException.
			SetStatusBarPosition();
			var tracker = this.TrackSelection;
			var toolWindow = _package.FindToolWindow(typeof(ElementEditorToolWindow), 0, true);

			if (toolWindow == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}

			var window = toolWindow as ElementEditorToolWindow;
			if (window == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}
			var windowFrame = toolWindow.Frame as IVsWindowFrame;
			if (windowFrame == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}

			// Only the first newly selected element is used; with an empty selection this is null
			// and the editor is cleared.
			var instantiableComponent = e.AddedSelectedElements.FirstOrDefault();
			var testAsset = instantiableComponent as ITestAsset;
			var testElement = instantiableComponent as ITestElement;
			if (testAsset == null && testElement == null)
			{
				window.ElementEditorControl.SetElement(null);
			}
			else
			{
				// An object that is both an ITestElement and an ITestAsset takes the element path.
				if (testElement != null)
				{
					window.ElementEditorControl.SetElement(testElement);
				}
				else
				{
					window.ElementEditorControl.SetAsset(e.OwningSuite, testAsset);
				}

				// Make sure the window is visible only when trying to edit a component not just when the user selects a component in the tree
				if (e.ForceShow || !_elementEditorShown)
				{
					ErrorHandler.ThrowOnFailure(windowFrame.Show());
					_elementEditorShown = true;
				}
			}

			// The Properties window is refreshed on every selection change, including one that
			// clears the editor.
			if (tracker != null)
			{
				ErrorHandler.ThrowOnFailure(tracker.OnSelectChange(_selectionContainer));
			}
		}

		/// <summary>
		/// Shows the components tool window each time the message arrives, creating it when needed
		/// and throwing NotSupportedException when it cannot be found or has no frame.
		/// </summary>
		private void OnShowToolbox(ShowToolboxMessage showToolboxMessage)
		{
			if (showToolboxMessage == null)
				return;

			var toolWindow = _package.FindToolWindow(typeof(TestSuiteComponentsToolWindow), 0, true);
			if (toolWindow == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}

			var window = toolWindow as TestSuiteComponentsToolWindow;
			if (window == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}
			var windowFrame = toolWindow.Frame as IVsWindowFrame;
			if (windowFrame == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}
			ErrorHandler.ThrowOnFailure(windowFrame.Show());
		}

		#region Setup And Hook Commands

		/// <summary>
		/// Hooks Mouse and Keyboard Commands
		/// </summary>
		private void SetupCommands()
		{
			// Without a menu command service none of these commands is registered.
			var serviceObject = GetService(typeof(IMenuCommandService));
			var menuCommandService = serviceObject as IMenuCommandService;

			if (menuCommandService != null)
			{
				// Undo and MultiLevelUndo share one pair of handlers, and so do Redo and
				// MultiLevelRedo.
				AddCommand(menuCommandService, VSConstants.GUID_VSStandardCommandSet97, (int)VSConstants.VSStd97CmdID.Undo, OnUndo, OnQueryUndo);
				AddCommand(menuCommandService, VSConstants.GUID_VSStandardCommandSet97, (int)VSConstants.VSStd97CmdID.Redo, OnRedo, OnQueryRedo);
				AddCommand(menuCommandService, VSConstants.GUID_VSStandardCommandSet97, (int)VSConstants.VSStd97CmdID.PasteNextTBXCBItem, OnPasteNextTbxcbItem, OnQueryPasteNextTbxcbItem);

				AddCommand(menuCommandService, VSConstants.GUID_VSStandardCommandSet97, (int)VSConstants.VSStd97CmdID.MultiLevelUndo, OnUndo, OnQueryUndo);
				AddCommand(menuCommandService, VSConstants.GUID_VSStandardCommandSet97, (int)VSConstants.VSStd97CmdID.MultiLevelRedo, OnRedo, OnQueryRedo);
			}
		}

		/// <summary>
		/// The query handler is attached to BeforeQueryStatus so the shell asks it for the enabled
		/// state before showing the command; a null handler is skipped.
		/// </summary>
		private static void AddCommand(IMenuCommandService mcs, Guid menuGroup, int commandId, EventHandler commandEvent, EventHandler queryEvent)
		{
			var menuCommandId = new CommandID(menuGroup, commandId);
			var cmdEvent = new OleMenuCommand(commandEvent, menuCommandId);

			if (queryEvent != null)
				cmdEvent.BeforeQueryStatus += queryEvent;

			mcs.AddCommand(cmdEvent);
		}

		/// <summary>
		/// Enables the command only when the toolbox clipboard cycler reports at least one data
		/// object for this pane.
		/// </summary>
		private void OnQueryPasteNextTbxcbItem(object sender, EventArgs e)
		{
			var cycler = GetService(typeof(SVsToolbox)) as IVsToolboxClipboardCycler;

			if (cycler != null)
			{
				int result;
				ErrorHandler.ThrowOnFailure(cycler.AreDataObjectsAvailable(this, out result));
				((MenuCommand)sender).Enabled = result > 0;
			}
		}

		/// <summary>
		/// Takes the next item from the toolbox clipboard ring and passes it to ItemPicked.
		/// </summary>
		private void OnPasteNextTbxcbItem(object sender, EventArgs e)
		{
			var cycler = GetService(typeof(SVsToolbox)) as IVsToolboxClipboardCycler;

			if (cycler != null)
			{
				IDataObject temp;
				ErrorHandler.ThrowOnFailure(cycler.GetAndSelectNextDataObject(this, out temp));
				ItemPicked(temp);
			}
		}

		private static void OnQueryUndo(object sender, EventArgs e)
		{
			((MenuCommand)sender).Enabled = true;
		}

		private static void OnUndo(object sender, EventArgs e)
		{
		}

		private static void OnQueryRedo(object sender, EventArgs e)
		{
			((MenuCommand)sender).Enabled = true;
		}

		private static void OnRedo(object sender, EventArgs e)
		{
		}
		#endregion

		#region Implementation: IPersist

		/// <summary>
		/// Reports the editor factory GUID, which IPersistFileFormat.GetClassID and
		/// IVsPersistDocData.GetGuidEditorType also return through this method.
		/// </summary>
		int IPersist.GetClassID(out Guid pClassId)
		{
			pClassId = LegiTestExtensionGuids.EditorFactory;
			return VSConstants.S_OK;
		}
		#endregion

		#region Implementation: IPersistFileFormat


		int IPersistFileFormat.SaveCompleted(string pszFilename)
		{
			return VSConstants.S_OK;
		}

		/// <summary>
		/// Only one format exists, so the format index is always 0.
		/// </summary>
		int IPersistFileFormat.GetCurFile(out string ppszFilename, out uint pnFormatIndex)
		{

			pnFormatIndex = 0;
			ppszFilename = _fileName;
			return VSConstants.S_OK;
		}

		/// <summary>
		/// Any format index other than 0 is rejected without touching the dirty flag.
		/// </summary>
		int IPersistFileFormat.InitNew(uint nFormatIndex)
		{
			if (nFormatIndex != 0)
			{
				return VSConstants.E_INVALIDARG;
			}

			_isDirty = false;
			return VSConstants.S_OK;
		}

		int IPersistFileFormat.GetClassID(out Guid pClassId)
		{
			ErrorHandler.ThrowOnFailure(((IPersist)this).GetClassID(out pClassId));
			return VSConstants.S_OK;
		}

		int IPersistFileFormat.GetFormatList(out string ppszFormatList)
		{
			// With the values below the list becomes "My Editor (*.legitest)\n*.legitest\n\n": a
			// description, a filter pattern, and a closing empty entry.
			var formatListInformation = string.Format(CultureInfo.InvariantCulture, "My Editor (*{0}){1}*{0}{1}{1}", new object[] { ".legitest", '\n' });
			ppszFormatList = formatListInformation;
			return VSConstants.S_OK;
		}

		/// <summary>
		/// A null path fails at once with E_INVALIDARG; grfMode is not used.
		/// </summary>
		int IPersistFileFormat.Load(string pszFilename, uint grfMode, int fReadOnly)
		{
			if (pszFilename == null)
				return VSConstants.E_INVALIDARG;

			try
			{
				// Stays true until the finally block, so IsDirty reports 0 for the whole load,
				// including early returns.
				_isLoading = true;
				((IVsUIShell)GetService(typeof(SVsUIShell)))?.SetWaitCursor();

				// Deserializing comes first, so if it throws, the read-only state, file name and
				// subscription are left as they were.
				var deserializedTestSuite = TestSuiteSerializer.Deserialize(pszFilename, false);
#pragma warning disable CC0031 // Check for null before calling a delegate
				// Masks the attributes down to the ReadOnly bit; for example, ReadOnly plus
				// Archive (0x21) masks to 0x01 and counts as read-only, as does a nonzero
				// fReadOnly.
				var fileAttributes = ((uint)System.IO.File.GetAttributes(pszFilename)) & (uint)FileAttributes.ReadOnly;
				if (fileAttributes == (uint)FileAttributes.ReadOnly || fReadOnly != 0)
#pragma warning restore CC0031 // Check for null before calling a delegate
				{
					SetReadOnly(true);
				}
				else
				{
					SetReadOnly(false);
				}

				// hr is null when there is no selection tracker; a failing tracker returns before
				// the new suite reaches the designer.
				var hr = TrackSelection?.OnSelectChange(_selectionContainer);

				if (hr != null)
				{
					if (ErrorHandler.Failed((int)hr))
						return (int)hr;
				}

				// Set the filename
				if (string.IsNullOrEmpty(_fileName) || string.Compare(_fileName, pszFilename, true, CultureInfo.CurrentCulture) != 0)
				{
					// Paths are compared case-insensitively, so reloading the same file keeps the
					// current name and subscription and sends no change notification.
					_fileName = pszFilename;
					SetFileChangeNotification(pszFilename, true);
					_isDirty = false;
					NotifyDocChanged();
				}

				// Fail when there is no designer to load the test suite into
				if (_testSuiteDesigner == null)
				{
					hr = VSConstants.E_FAIL;
					ErrorHandler.Failed((int)hr);
					return (int)hr;
				}

				// The dirty flag is cleared again after assigning, since assigning the suite may
				// raise TestSuiteChanged.
				_testSuiteDesigner.AssignTestSuite(deserializedTestSuite, _fileName);
				_isDirty = false;
			}
			finally
			{
				_isLoading = false;
			}
			return VSConstants.S_OK;
		}

		int IPersistFileFormat.IsDirty(out int isDocumentDirty)
		{
			// Reports 1 only when data changed and no load is in progress.
			isDocumentDirty = (DataChanged && !_isLoading) ? 1 : 0;
			return VSConstants.S_OK;
		}

		int IPersistFileFormat.Save(string filename, int isRemember, uint nFormatIndex)
		{
			var hr = VSConstants.S_OK;
			var callFileChangeNotification = false;

			// Saving to the current file, so suspend file change notifications while writing
			if (filename == null || filename == _fileName)
			{
				// A null name or the current name counts as a plain save to the current file, so
				// isRemember is forced on.
				isRemember = 1;
				callFileChangeNotification = true;
			}

			if (callFileChangeNotification)
			{
				// Notifications for the file are suspended while it is written, so the editor's
				// own write does not trigger the reload prompt; the finally block resumes them.
				SuspendFileChangeNotification(filename, 1);
			}

			try
			{
				if (this._testSuiteDesigner != null)
				{
					(_package.FindToolWindow(typeof(ElementEditorToolWindow), 0, false) as ElementEditorToolWindow)?.ElementEditorControl?.CommitChanges();

					var testSuit = _testSuiteDesigner.TestSuite;
					if (testSuit != null)
					{
						// Releases the custom-tool suspension that RenameDocData records for this
						// suite before the file is written.
						CustomToolSuspensionTracker.Release(testSuit.UniqueId);
						TestSuiteHelper.SaveTestSuite(testSuit, filename);
					}
					else
					{
						hr = VSConstants.E_FAIL;
					}
				}
				else
				{
					hr = VSConstants.E_FAIL;
				}
			}
			catch (ArgumentException)
			{
				hr = VSConstants.E_FAIL;
			}
			catch (IOException)
			{
				hr = VSConstants.E_FAIL;
			}
			finally
			{
				if (callFileChangeNotification)
				{
					SuspendFileChangeNotification(filename, 0);
				}
			}

			// On failure the file name, dirty flag and backup flag stay as they were.
			if (VSConstants.E_FAIL == hr)
				return hr;

			// isRemember tells if the file is just a save
			if (isRemember != 0)
			{
				// For a remembered save under a new name, the subscription moves to the new file
				// before _fileName is updated.
				if (filename != null && !this._fileName.Equals(filename))
				{
					SetFileChangeNotification(this._fileName, false);
					SetFileChangeNotification(filename, true);
					_fileName = filename;
				}

				_isDirty = false;
				this._testSuiteDesigner?.SetGeneratedTestsOutOfDate(false);
				// After a remembered save the editor is enabled and its caption cleared, without
				// checking the file's attributes.
				SetReadOnly(false);
			}

			var tracker = TrackSelection;
			if (tracker != null)
			{
				// When a tracker exists, the method returns the tracker's result rather than the
				// save result.
				hr = tracker.OnSelectChange(_selectionContainer);
			}

			// Any save that gets past the failure check marks the backup as current.
			_backupObsolete = false;
			return hr;
		}

		#endregion

		#region Implementation: IVsPersistDocData


		int IVsPersistDocData.IsDocDataDirty(out int pfDirty)
		{
			// Delegates to IsDirty, so a document being loaded also reports clean here.
			return ((IPersistFileFormat)this).IsDirty(out pfDirty);
		}

		int IVsPersistDocData.SaveDocData(VSSAVEFLAGS dwSave, out string pbstrMkDocumentNew, out int pfSaveCanceled)
		{
			pbstrMkDocumentNew = null;
			pfSaveCanceled = 0;
			int hr;
			switch (dwSave)
			{
				case VSSAVEFLAGS.VSSAVE_Save:
				case VSSAVEFLAGS.VSSAVE_SilentSave:
					// Query the user if he wants to
					// save the changes
					uint queryResult;

					// Asks the query-save service whether the file may be saved; the result code
					// picks one of the branches below.
					hr = ((IVsQueryEditQuerySave2) GetService(typeof (SVsQueryEditQuerySave))).QuerySaveFile(_fileName, 0, null, out queryResult);

					if (ErrorHandler.Failed(hr))
						return hr;

					switch ((tagVSQuerySaveResult) queryResult)
					{
						case tagVSQuerySaveResult.QSR_NoSave_Continue:
							// The user does not want to save, and the save was cancelled
							break;
						case tagVSQuerySaveResult.QSR_NoSave_Cancel:
							// CANCEL - do not save. The save routine will be cancelled
							pfSaveCanceled = -1;
							break;
						case tagVSQuerySaveResult.QSR_SaveOK:
						{
							hr = ((IVsUIShell) GetService(typeof (SVsUIShell))).SaveDocDataToFile(dwSave, this, _fileName, out pbstrMkDocumentNew, out pfSaveCanceled);
							if (ErrorHandler.Failed(hr))
								return hr;
						}
							break;
						case tagVSQuerySaveResult.QSR_ForceSaveAs:
							// The file has to be saved under a new name
							hr = ((IVsUIShell) GetService(typeof (SVsUIShell))).SaveDocDataToFile(VSSAVEFLAGS.VSSAVE_SaveAs, this, _fileName, out pbstrMkDocumentNew, out pfSaveCanceled);
							if (ErrorHandler.Failed(hr))
								return hr;
							break;
						default:
							// An unknown query result throws instead of returning an HRESULT.
							throw new NotSupportedException("Unsupported result from QEQS");
					}

					break;
				case VSSAVEFLAGS.VSSAVE_SaveAs:
				case VSSAVEFLAGS.VSSAVE_SaveCopyAs:
					// Adds the extension when it is missing, compared case-insensitively:
					// "suite.LEGITEST" is kept, "suite" becomes "suite.legitest" and "suite.xml"
					// becomes "suite.xml.legitest"; _fileName itself is changed before the shell
					// saves.
					if (string.Compare(".legitest", Path.GetExtension(_fileName), true, CultureInfo.CurrentCulture) != 0)
					{
						_fileName += ".legitest";
					}

					// This is a Save As operation, should not be tracking as the file is reopened after the save.
					hr = ((IVsUIShell)GetService(typeof(SVsUIShell))).SaveDocDataToFile(dwSave, this, _fileName, out pbstrMkDocumentNew, out pfSaveCanceled);
					if (ErrorHandler.Failed(hr)) return hr;
					break;
				default:
					// Any save flag other than the four handled above throws.
					throw new ArgumentException("Unsupported Save flag");
			}
			return VSConstants.S_OK;
		}

		int IVsPersistDocData.LoadDocData(string pszMkDocument)
		{
			// Loads with mode 0 and no read-only request, so read-only comes only from the file
			// attribute.
			return ((IPersistFileFormat)this).Load(pszMkDocument, 0, 0);
		}

		int IVsPersistDocData.SetUntitledDocPath(string pszDocDataPath)
		{
			// Only resets the dirty flag; the untitled path is not stored.
			return ((IPersistFileFormat)this).InitNew(0);
		}

		int IVsPersistDocData.GetGuidEditorType(out Guid pClassId)
		{
			return ((IPersistFileFormat)this).GetClassID(out pClassId);
		}

		int IVsPersistDocData.Close()
		{
			// Unregisters the designer and detaches the four handlers added in PrivateInit, then
			// clears the element editor.
			this._testSuiteDesigner.UnregisterEverything();

			this._testSuiteDesigner.GotFocus -= this.OnGotFocus;
			this._testSuiteDesigner.InstantiableComponentSelectionChanged -= this.OnEditableElementEditableElementSelectionChanged;
			this._testSuiteDesigner.TestSuiteChanged -= this.OnTestSuiteChanged;
			this._testSuiteDesigner.RunTestSuiteTests -= OnRunTestSuiteTests;
			this.UnsetToolWindowContent();
			return VSConstants.S_OK;
		}

		private void UnsetToolWindowContent()
		{
			// Uses create true, so the element editor window is created if it does not yet exist;
			// it throws when the window cannot be found or has the wrong type.
			var elementEditor = _package.FindToolWindow(typeof(ElementEditorToolWindow), 0, true);

			if (elementEditor == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}

			var editorToolWindow = elementEditor as ElementEditorToolWindow;
			if (editorToolWindow == null)
			{
				throw new NotSupportedException(Resources.CanNotCreateWindow);
			}

			editorToolWindow.ElementEditorControl.SetElement(null);
		}

		int IVsPersistDocData.IsDocDataReloadable(out int pfReloadable)
		{
			// Always reports the document as reloadable, which allows the shell to call
			// ReloadDocData.
			pfReloadable = 1;
			return VSConstants.S_OK;
		}

		int IVsPersistDocData.RenameDocData(uint grfAttribs, IVsHierarchy pHierNew, uint itemidNew, string pszMkDocumentNew)
		{
			// Acts only when the new name differs; this comparison is case-sensitive, unlike the
			// one in Load.
			if (pszMkDocumentNew != null && !_fileName.Equals(pszMkDocumentNew))
			{
				SetFileChangeNotification(_fileName, false);
				SetFileChangeNotification(pszMkDocumentNew, true);
				_fileName = pszMkDocumentNew;

				// Update name and asset paths in the test suite
				var testSuite = this._testSuiteDesigner.TestSuite;
				if (testSuite != null)
				{
					// Suspends the custom tool for this suite until the next Save releases it,
					// then rewrites the suite's name and asset paths and tells the designer about
					// the new name.
					CustomToolSuspensionTracker.Suspend(testSuite.UniqueId);
					TestSuiteSerializer.ApplyNameAndAssetPath(_fileName, testSuite);
					this._testSuiteDesigner.NotifyFileNameChanged(_fileName);
				}
			}
			return VSConstants.S_OK;
		}

		int IVsPersistDocData.ReloadDocData(uint grfFlags)
		{
			// Reuses Load with the current path; grfFlags arrives as grfMode, which Load does not
			// use.
			return ((IPersistFileFormat)this).Load(_fileName, grfFlags, 0);
		}

		#endregion

		#region Implementation: IVsPersistDocDataEx

		int IVsPersistDocData.OnRegisterDocData(uint docCookie, IVsHierarchy pHierNew, uint itemidNew)
		{
			return VSConstants.S_OK;
		}

		#endregion

		#region Implementation: IVsFileChangeEvents

		int IVsFileChangeEvents.FilesChanged(uint cChanges, string[] rgpszFile, uint[] rggrfChange)
		{
			// Empty or null input is rejected before the ignore level is checked.
			if (cChanges == 0 || rgpszFile == null || rggrfChange == null)
			{
				return VSConstants.E_INVALIDARG;
			}

			// Changes arriving while ignored are dropped, not queued.
			if (_ignoreFileChangeLevel != 0)
			{
				return VSConstants.S_OK;
			}

			// cChanges is used as the count for both arrays.
			for (uint iFile = 0; iFile < cChanges; ++iFile)
			{
				// Only entries matching the open file's path, ignoring case, are handled.
				if (!string.IsNullOrEmpty(rgpszFile[iFile]) && string.Compare(rgpszFile[iFile], _fileName, true, CultureInfo.CurrentCulture) == 0)
				{
					// An attribute change rereads the ReadOnly bit at once and updates the editor
					// state.
					if ((rggrfChange[iFile] & (uint)_VSFILECHANGEFLAGS.VSFILECHG_Attr) != 0)
					{
						var attributes = ((uint)System.IO.File.GetAttributes(_fileName)) & (uint)FileAttributes.ReadOnly;
						SetReadOnly(attributes == (uint)FileAttributes.ReadOnly);
					}

					// A size or time change starts a new one-second timer, and only when none is
					// pending; further changes before the tick are covered by that same prompt.
					if ((rggrfChange[iFile] & (uint)(_VSFILECHANGEFLAGS.VSFILECHG_Size | _VSFILECHANGEFLAGS.VSFILECHG_Time)) != 0 && !_fileChangedTimerSet)
					{
						_fileChangeTrigger = new System.Windows.Forms.Timer();
						_fileChangedTimerSet = true;
						// Start the timer
						_fileChangeTrigger.Interval = 1000; // 1 Second
						_fileChangeTrigger.Tick += OnFileChangeEvent;
						_fileChangeTrigger.Enabled = true;
					}
				}
			}

			return VSConstants.S_OK;
		}

		int IVsFileChangeEvents.DirectoryChanged(string pszDirectory)
		{
			return VSConstants.S_OK;
		}

		#endregion

		#region Implementation: IVsDocDataFileChangeControl

		int IVsDocDataFileChangeControl.IgnoreFileChanges(int fIgnore)
		{
			// Calls nest: for example, two ignores and one release leave the level at 1, so
			// FilesChanged still drops changes; the count never goes below 0.
			if (fIgnore != 0)
			{
				_ignoreFileChangeLevel++;
			}
			else
			{
				if (_ignoreFileChangeLevel > 0)
					_ignoreFileChangeLevel--;

				// On each release the ReadOnly attribute is reread, since it may have changed
				// while changes were ignored.
				var attributes = ((uint)System.IO.File.GetAttributes(_fileName)) & (uint)FileAttributes.ReadOnly;
				SetReadOnly(attributes == (uint)FileAttributes.ReadOnly);
			}
			return VSConstants.S_OK;
		}
		#endregion

		#region Implementation: Misc

		/// <summary>
		/// Keeps at most one subscription, tracked by the cookie; when the change service is
		/// unavailable, nothing happens.
		/// </summary>
		private void SetFileChangeNotification(string pszFileName, bool isAdvise)
		{
			if (_vsFileChangeEx == null)
			{
				_vsFileChangeEx = GetService(typeof(SVsFileChangeEx)) as IVsFileChangeEx;
			}
			if (_vsFileChangeEx == null)
				return;

			if (isAdvise)
			{
				if (_vsFileChangeCookie == 0)
				{
					_vsFileChangeEx.AdviseFileChange(pszFileName, (uint)(_VSFILECHANGEFLAGS.VSFILECHG_Attr | _VSFILECHANGEFLAGS.VSFILECHG_Time | _VSFILECHANGEFLAGS.VSFILECHG_Size), this, out _vsFileChangeCookie);
				}
			}
			else
			{
				if (_vsFileChangeCookie != 0)
				{
					_vsFileChangeEx.UnadviseFileChange(_vsFileChangeCookie);
					_vsFileChangeCookie = 0;
				}
			}
		}

		private void SuspendFileChangeNotification(string pszFileName, int isSuspend)
		{
			if (_vsFileChangeEx == null)
			{
				_vsFileChangeEx = GetService(typeof(SVsFileChangeEx)) as IVsFileChangeEx;
			}
			if (_vsFileChangeEx == null)
				return;

			// Before resuming, SyncFile makes the shell take the file's current state as its
			// baseline, so the write that just happened is not reported as a change.
			if (isSuspend == 0)
			{
				var hr = _vsFileChangeEx.SyncFile(pszFileName);
				if (hr == VSConstants.E_FAIL)
					return;
			}

			// IgnoreFile is keyed by the cookie from SetFileChangeNotification, with isSuspend 1
			// ignoring and 0 resuming.
			_vsFileChangeEx.IgnoreFile(_vsFileChangeCookie, null, isSuspend);
		}
		#endregion

		#region Implementation: IVsFileBackup

		int IVsFileBackup.BackupFile(string pszBackupFileName)
		{
			var hr = VSConstants.S_OK;
			try
			{
				// Only marks the backup as current and returns S_OK.
				_backupObsolete = false;
			}
			catch (ArgumentException)
			{
				hr = VSConstants.E_FAIL;
			}
			catch (IOException)
			{
				hr = VSConstants.E_FAIL;
			}

			return hr;
		}

		int IVsFileBackup.IsBackupFileObsolete(out int pbObsolete)
		{
			// Reports 1 while the backup is obsolete.
			pbObsolete = (_backupObsolete) ? 1 : 0;
			return VSConstants.S_OK;
		}

		#endregion

		#region Implementation of IVsToolboxUser


		///--- Run-time support for the clipboard cycler (in the toolbox context menu)

		public int IsSupported(IDataObject pDO)
		{
			// Wraps the OLE data object; an item counts as supported only when it offers Unicode
			// text, otherwise the method returns S_FALSE.
			var data = new Microsoft.VisualStudio.Shell.OleDataObject(pDO);

#pragma warning disable CC0031 // Check for null before calling a delegate
			if (data.GetDataPresent(System.Windows.Forms.DataFormats.UnicodeText))
				return VSConstants.S_OK;
#pragma warning restore CC0031 // Check for null before calling a delegate

			return VSConstants.S_FALSE;
		}

		public int ItemPicked(IDataObject pDO)
		{
			return VSConstants.S_OK;
		}

		#endregion
		#region Supporting Classs EditorProperties

		/// <summary>
		/// Disables the content while read-only and sets the editor caption from a resource string,
		/// or to empty when writable.
		/// </summary>
		private void SetReadOnly(bool isFileReadOnly)
		{
			(Content as System.Windows.Controls.UserControl)?.SetValue(System.Windows.Controls.Control.IsEnabledProperty, !isFileReadOnly);

			// Show information in the editor caption
			var windowFrame = (IVsWindowFrame)GetService(typeof(SVsWindowFrame));
			var info = string.Empty;
			if (isFileReadOnly)
			{
				info = GetResourceString("@100");
			}

			ErrorHandler.ThrowOnFailure(windowFrame.SetProperty((int)__VSFPROPID.VSFPROPID_EditorCaption, info));
			// Every read-only update marks the backup as obsolete.
			_backupObsolete = true;
		}

		private void OnFileChangeEvent(object sender, EventArgs e)
		{
			// The timer is disabled first so each change produces a single prompt.
			_fileChangeTrigger.Enabled = false;

			var file = GetResourceString("@101");

			// Show a Message Box to prompt the user.
			var uiShell = GetService(typeof(SVsUIShell)) as IVsUIShell;
			var result = 0;
			var clsid = Guid.Empty;
			if (uiShell != null)
			{
				// Shows a Yes/No/Cancel box titled with the file path; without the UI shell,
				// result stays 0 and no reload happens.
				ErrorHandler.ThrowOnFailure(uiShell.ShowMessageBox(0, ref clsid, _fileName, file, null, 0, OLEMSGBUTTON.OLEMSGBUTTON_YESNOCANCEL, OLEMSGDEFBUTTON.OLEMSGDEFBUTTON_FIRST, OLEMSGICON.OLEMSGICON_QUERY, 0, out result));
			}

			// The shell's Yes result and DialogResult.Yes share the value 6, so only Yes reloads
			// the file.
			if (result == (int)System.Windows.Forms.DialogResult.Yes)
			{
				ErrorHandler.ThrowOnFailure(((IVsPersistDocData)this).ReloadDocData(0));
			}
			// Cleared after the prompt, so a later change can start a new timer.
			_fileChangedTimerSet = false;
		}

		[SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "SVsResourceManager", Justification = "Is correct.")]
		internal string GetResourceString(string resourceName)
		{
			// Needs the pane to be sited; without the resource manager service it throws.
			var resourceManager = (IVsResourceManager)GetService(typeof(SVsResourceManager));

			if (resourceManager == null)
			{
				throw new InvalidOperationException("Could not get SVsResourceManager service. Make sure the package is Sited before calling this method");
			}
			string resourceValue;
			// Resources are looked up by the package type's GUID, so the names passed in must
			// exist in that package's resources.
			var packageGuid = _package.GetType().GUID;
			ErrorHandler.ThrowOnFailure(resourceManager.LoadResourceString(ref packageGuid, -1, resourceName, out resourceValue));

			return resourceValue;
		}

		private void OnGotFocus(object sender, RoutedEventArgs e)
		{
			// Recreates the status-bar timer when Dispose has set it to null, then starts it.
			if (_fnfStatusbarTrigger == null)
			{
				// Create a new timer for the status bar update
				_fnfStatusbarTrigger = new System.Windows.Forms.Timer();
			}
			// Start the timer
			_fileChangeTrigger.Interval = 1000; // 1 Second
			_fnfStatusbarTrigger.Tick += OnSetStatusBar;
			_fnfStatusbarTrigger.Start();

			var service = GetService(typeof(SVsTrackSelectionEx)) as IVsTrackSelectionEx;
			// Passes _userContext, which carries the F1 keyword, to the selection-tracking service
			// when that service is available.
			service?.OnElementValueChange(5, 0, _userContext);

		}

		private void OnSetStatusBar(object sender, EventArgs e)
		{
			// Stops the timer first so each start refreshes the status bar once.
			_fnfStatusbarTrigger.Stop();
			ErrorHandler.ThrowOnFailure(((IVsStatusbarUser)this).SetInfo());
		}

		int IVsStatusbarUser.SetInfo()
		{
			// All three calls are always made; any nonzero result, S_FALSE included, makes SetInfo
			// return E_FAIL.
			var insModeResult = this.SetStatusBarInsertMode();
			var selModeResult = this.SetStatusBarSelectionMode();
			var casrResult = this.SetStatusBarPosition();

			if (insModeResult != 0 || selModeResult != 0 || casrResult != 0)
			{
				return VSConstants.E_FAIL;
			}

			return VSConstants.S_OK;
		}

		/// <summary>
		///     A private method to call IVsStatusBar::SetInsMode().
		/// </summary>
		private int SetStatusBarInsertMode()
		{
			var statusbar = GetService(typeof(SVsStatusbar)) as IVsStatusbar;
			if (statusbar == null)
				return VSConstants.E_FAIL;

			object value = 0; // zero is ins, non-zero is OVR
			return statusbar.SetInsMode(ref value);
		}

		/// <summary>
		///     A private method to call IVsStatusBar::SetSelMode().
		/// </summary>
		private int SetStatusBarSelectionMode()
		{
			var statusbar = GetService(typeof(SVsStatusbar)) as IVsStatusbar;
			if (statusbar == null)
				return VSConstants.E_FAIL;

			object value = 0; // zero is normal selection, non-zero is extended selection
			return statusbar.SetSelMode(ref value);
		}

		/// <summary>
		///     A private method to call IVsStatusBar::SetCursorPosition().
		/// </summary>
		private int SetStatusBarPosition()
		{
			var statusbar = GetService(typeof(SVsStatusbar)) as IVsStatusbar;
			if (statusbar == null)
				return VSConstants.E_FAIL;

			// The designer has no text cursor, so a fixed position of 1, 1 is reported.
			object row = 1; // how far the cursor is below the top of the status bar area (yikes!)
			object column = 1; // how far the cursor is to the right of the beginning of the status bar area (doubleyikes!)

			return statusbar.SetLineChar(ref row, ref column);
		}
		/// <summary>
		/// The object the Properties window shows for this editor; FileName reads the pane's
		/// current path on each access.
		/// </summary>
		private class EditorProperties
		{
			readonly EditorPane _editor;

			public EditorProperties(EditorPane editor)
			{
				_editor = editor;
			}

			[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Reviewed")]
			public string FileName
			{
				get
				{
					return _editor.FileName;
				}
			}

			/// <summary>
			/// A plain auto-property that is not linked to the pane or the suite.
			/// </summary>
			[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode", Justification = "Reviewed")]
			[Display]
			public string TestSuiteName { get; set; }
		}
		#endregion
		#endregion
	}
}
