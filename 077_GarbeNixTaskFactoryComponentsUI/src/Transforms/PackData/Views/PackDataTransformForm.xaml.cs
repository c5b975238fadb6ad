/*
 * Code-behind for the pack-data editor window. It builds the view model around the component
 * metadata and keeps a syntax-highlighting template editor in step with the view model's Template.
 * It also lets inputs and columns be dragged from a tree into that editor as template snippets.
 * Template creation requests arrive through the MvvmLight messenger and open a delimited or XML
 * options dialog, while JSON gets an empty options reply at once. The messenger registration made
 * in the constructor is removed when the window closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using Alsing.SourceCode;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.DataTransformationServices.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.Transforms.PackData;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages;
using GarbeNix.TaskFactory.Components.UI.Transforms.PackData.ViewModels;
using Telerik.Windows.Controls;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Views
{
	/// <summary>
	/// Interaction logic for PackDataTransformForm.xaml
	/// </summary>
	public partial class PackDataTransformForm : BaseWindow
	{
		private PackDataTransformViewModel _viewModel;
		/// <summary>
		/// Position recorded at left-button press; Tree_MouseMove measures from it to decide when a
		/// drag starts.
		/// </summary>
		private Point startPoint;

		public PackDataTransformForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
		{
			InitComponent();

			// Registered with this window as recipient and paired with the Unregister in
			// BaseWindow_Closing.
			Messenger.Default.Register<TemplateCreateRequestMessage>(this, OnTemplateCreateRequest);
			var controlViewModel = new DtsSurfaceMappingControlViewModel(MappingControl, new System.Windows.Forms.ToolTip(), metaData);
			// TemplateChanged is passed in so the view model can push new template text into the
			// editor.
			_viewModel = new PackDataTransformViewModel(metaData, new DialogService(), controlViewModel, TemplateChanged);
			this.DataContext = _viewModel;
			_viewModel.RequestClose += Close;

			// The Change handler is attached before the initial text is set. From here
			// TemplateChanged copies view model to editor and Document_Change copies editor to
			// view model.
			SyntaxTemplate.Document.Change += Document_Change;
			SyntaxTemplate.Document.Text = _viewModel.Template;
			SyntaxTemplate.DragDrop += Template_OnDragDrop;
			// The syntax definition comes from an embedded resource and extends the editor's
			// parser.
			var additionalSyntax = LoadSyntaxFile("GarbeNix.TaskFactory.Components.UI.Resources.DotLiquid.syn");
			SyntaxTemplate.Document.Parser.Init(additionalSyntax);
			SyntaxTemplate.AllowDrop = true;

			ComponentLevel = ComponentLevelEnum.Professional;
			HelpId = "packdatatransform";

			TfFooterControl.DataContext = new FooterControlViewModel(this);

			try
			{
				Icon = ControlsHelper.GetIconFromResources("GarbeNix.TaskFactory.Components.UI.Resources.PackColumns.ico");
			}
			catch (Exception ex)
			{
				//Its okay if icon doesn't work
			}

			TfHeaderControl.HeaderImageSource = ControlsHelper.GetImageFromResources("GarbeNix.TaskFactory.Components.UI.Resources.PackColumns_50.png");
		}

		private void InitComponent()
		{
			if (_contentLoaded)
				return;

			_contentLoaded = true;
			// The pack URI names the UI assembly with the version number inserted, and
			// _contentLoaded makes the XAML load happen only once.
			var resourceLocator = new Uri("/GarbeNix.TaskFactory.Components" + ControlsHelper.GetVersionNumber() + ".UI;component/transforms/packdata/views/packdatatransformform.xaml", UriKind.Relative);
			System.Windows.Application.LoadComponent(this, resourceLocator);
		}

		private void OnTemplateCreateRequest(TemplateCreateRequestMessage message)
		{
			try
			{
				// Enum values other than these three fall through and do nothing.
				switch (message.Type)
				{
					case PackDataTransform.TemplateTypeEnum.Delimited:
						var delimited = new PackDelimitedControl();
						delimited.ShowDialog();
						break;
					case PackDataTransform.TemplateTypeEnum.Xml:
						var xmlControl = new PackXmlControlView();
						xmlControl.ShowDialog();
						break;
					case PackDataTransform.TemplateTypeEnum.Json:
						// Json has no options dialog: empty options are sent back
						Messenger.Default.Send(new TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum.Json, new Dictionary<string, object>()));
						break;
				}
			}
			catch (Exception ex)
			{
				// Failures are shown in a message box and not rethrown, so the editor window stays
				// open.
				MessageHandler.ShowMessage(string.Format("Could not generate template. Error was '{0}'", ex.Message), "Generate Template Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, null);
			}
		}

		private void TemplateChanged(string template)
		{
			SyntaxTemplate.Document.Text = template;
		}

		private void Document_Change(object sender, EventArgs e)
		{
			_viewModel.Template = SyntaxTemplate.Document.Text;
		}

		/// <summary>
		/// Reads the whole embedded resource as text and parses it as XML, closing the reader and
		/// then the stream in the finally block. A missing resource name gives a null stream, which
		/// the StreamReader constructor rejects with an exception.
		/// </summary>
		private SyntaxDefinition LoadSyntaxFile(string syntaxResourceName)
		{
			StreamReader streamReader = null;
			Stream stream = null;
			try
			{
				stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(syntaxResourceName);
				streamReader = new StreamReader(stream);
				string result = streamReader.ReadToEnd();
				var loader = new SyntaxDefinitionLoader();
				return loader.LoadXML(result);
			}
			finally
			{
				if (streamReader != null)
				{
					streamReader.Close();
					streamReader.Dispose();
				}
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
				}
			}
		}

		private void MappingsTreeList_OnSelectionChanged(object sender, SelectionChangeEventArgs e)
		{
			_viewModel.MappingItemChanged(MappingsTreeList.SelectedItem);
		}

		private void Tree_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			startPoint = e.GetPosition(null);
		}

		private void Tree_MouseMove(object sender, MouseEventArgs e)
		{
			try
			{
				if (e.LeftButton == MouseButtonState.Pressed)
				{
					// Get the current mouse position
					Point mousePos = e.GetPosition(null);
					Vector diff = startPoint - mousePos;

					// A drag starts only after the pointer moves past the system minimum drag
					// distance on either axis.
					if (Math.Abs(diff.X) > SystemParameters.MinimumHorizontalDragDistance ||
						Math.Abs(diff.Y) > SystemParameters.MinimumVerticalDragDistance)
					{
						var tree = sender as System.Windows.Controls.TreeView;
						if (tree == null)
							return;

						StringBuilder sb = new StringBuilder();
						var item = tree.SelectedItem as GarbeNix.TaskFactory.Models.Input;
						if (item == null)
						{
							//Model may be a column
							var inputColumn = tree.SelectedItem as GarbeNix.TaskFactory.Models.InputColumn;
							if (inputColumn == null)
								return;

							var inputName = inputColumn.ParentInput.Name;
							// Columns of the main input use the input's own name. For any other
							// input, the digits after the letters are captured: column Amount on
							// Input2 gives {{ row2.Amount }}, and a name with no such digits gives
							// just row.
							if (inputColumn.ParentInput != _viewModel.MainInput)
							{
								//grab the index out of name
								var regex = new Regex(@"[a-zA-Z]+(\d+)");
								var index = regex.Match(inputColumn.ParentInput.Name).Groups[1].Value;
								inputName = string.Format("row{0}", index);
							}
							//its a column
							sb.Append(string.Format("{{{{ {0}.{1} }}}}", inputName, inputColumn.Name));
						}
						else
						{
							// Dragging the main input produces an empty snippet, so the check
							// below starts no drag.
							if (item == _viewModel.MainInput)
								sb.Append(string.Empty); //don't do anything here
							else
							{
								//grab the index out of name
								var regex = new Regex(@"[a-zA-Z]+(\d+)");
								var index = regex.Match(item.Name).Groups[1].Value;
								var name = string.Format("row{0}", index);
								// Example: input Input3 yields {% for row3 in Input3.Rows -%} {%
								// endfor -%}.
								sb.Append(string.Format("{{% for {0} in {1}.Rows -%}} {{% endfor -%}}", name, item.Name));
							}
						}

						// The snippet is passed as plain text with the Move effect.
						if (e.LeftButton == MouseButtonState.Pressed && !string.IsNullOrEmpty(sb.ToString()))
						{
							var obj = new DataObject(sb.ToString());
							DragDrop.DoDragDrop(this, obj, DragDropEffects.Move);
						}
					}
				}
			}
			catch (Exception ex)
			{
				MessageHandler.ShowMessage(string.Format("Could not start drag and drop with the treeview. Error was '{0}'", ex.Message), "Information", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk, null);
			}
		}

		private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			Messenger.Default.Unregister<TemplateCreateRequestMessage>(this, OnTemplateCreateRequest);
		}

		private void Template_OnDragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// After a drop, focus moves into the editor.
			SyntaxTemplate.Focus();
		}
	}
}
