using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.DocumentGen;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.DocumentGen.Renderers;
using GarbeNix.DocumentGen.Renderers.Html;
using GarbeNix.UI.Activities;
using GarbeNix.Common.Events;

namespace ComparisonDocumentation
{
	/// <summary>
	/// Progress-reporting activity that writes comparison documentation for one request through
	/// every renderer that request selects.
	/// </summary>
	class ComparisonDocumentGenerationActivity : ActivityBase
	{
		#region Fields

		private readonly ComparisonDocumentRequest _request;

		private bool _hasFinalizationStage;

		#endregion

		#region Metadata

		private static readonly Guid ActivityUniqueId = new Guid("96E30587-0277-44A1-AA18-EECB96CD70A3");

		public const string DocumentTitle = "DocumentTitle";
		public const string LeftTitle = "LeftTitle";
		public const string LeftSource = "LeftSource";
		public const string RightTitle = "RightTitle";
		public const string RightSource = "RightSource";

		#endregion

		public ComparisonDocumentGenerationActivity(ComparisonDocumentRequest request)
			: base(
				ActivityUniqueId,
				GetActivityName(request.DocumentTitle))
		{
			// This check comes after the base constructor call, which has already read
			// request.DocumentTitle, so a null request fails there first.
			if (request == null) throw new ArgumentNullException("request");
			_request = request;

			// Ensure license compliance
			ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true);

			// Package activity metadata
			ActivityMetadata[DocumentTitle] = request.DocumentTitle;
			ActivityMetadata[LeftTitle] = request.LeftTitle;
			ActivityMetadata[LeftSource] = request.LeftSource;
			ActivityMetadata[RightTitle] = request.RightTitle;
			ActivityMetadata[RightSource] = request.RightSource;
		}

		private static string GetActivityName(string documentTitle)
		{
			return string.Format(
				CultureInfo.CurrentCulture,
				Strings.ComparisonDocumentGenerationActivity_Generating_change_documentation___0__,
				documentTitle);
		}

		protected override void RunProcessInternal()
		{
			// Report some initial progress to the user
			RootMessageNode
				.Add(Strings.ComparisonDocumentGenerationActivity_Preparing___, StatusMessageType.Information)
				.Add(Strings.ComparisonDocumentGenerationActivity_Creating_output_renderers___, StatusMessageType.Information);

			// Declared outside the try so the finally block can dispose whatever renderers were
			// created, including after generation throws.
			List<IRenderer> renderers = null;

			try
			{
				// Create the renderers while reporting progress messages back to the caller
				renderers = CreateRenderers();

				// Create the generator instance which drives the rendering of the documentation
				var generator = new ComparisonPairDocumentGenerator(renderers);

				// Setup event handling - it is the responsibility of the client code to provide this event handling as it is used
				// to report status of the rendering process back to the user.
				generator.ProgressChanged += GeneratorOnProgressUpdated;
				// Handlers must be attached before Generate, because the generator raises these
				// events during the call.
				generator.RenderStarting += GeneratorOnRenderStarted;
				generator.TopicCountCalculated += GeneratorOnPageCountDetermined;
				generator.FinalizationStarting += GeneratorOnRenderFinalizationStarted;

				// Generate the documentation
				Attempt.Action(() => generator.Generate(_request),
					ex => new InvalidOperationException(Strings.ComparisonDocumentGenerationActivity_Failed_while_generating_documentation, ex));

				// Report the activity is completed
				base.OnProgressUpdated(100);

				// Add any warnings to the final log
				AddDocumentWarnings(renderers);
			}
			finally
			{
				// Ensure renderers are cleaned up
				if (renderers != null)
					renderers.Each(x => x.Dispose());
			}
		}

		/// <summary>
		/// Adds warning information to the carbon root message about potential issues with the generated document
		/// </summary>
		/// <param name="renderers"></param>
		private void AddDocumentWarnings(List<IRenderer> renderers)
		{
			// Failures are summarized once: a single error when every output failed, otherwise one
			// warning per failed renderer.
			if (renderers.Any(x => !x.CompletedSuccessfully))
			{
				// If all output types failed...
				if (renderers.All(x => !x.CompletedSuccessfully))
				{
					RootMessageNode.Add(Strings.ComparisonDocumentGenerationActivity_Generation_of_all_output_types_failed_, StatusMessageType.Error);
				}
				else
				{
					// Warn about each renderer that failed
					foreach (var renderer in renderers.Where(x => !x.CompletedSuccessfully))
					{
						RootMessageNode.Add(string.Format(
							CultureInfo.CurrentCulture,
							Strings.ComparisonDocumentGenerationActivity_The_renderer___0___failed_to_complete_successfully_,
							renderer.RendererTypeName), StatusMessageType.Warning);
					}
				}

				// Add specific details about certain renderers that have failed
				if (renderers.OfType<ChmRenderer>().Any(x => !x.CompletedSuccessfully))
				{
					RootMessageNode.Add(
						Strings.ComparisonDocumentGenerationActivity_The_Microsoft_Help_Compiler_failed_to_produce_output__the_size_of_the_generated_documentation_may_be_too_large_,
						StatusMessageType.Warning);
				}
			}
		}

		private List<IRenderer> CreateRenderers()
		{
			// Creating renderers for all outputs is wrapped so any failure surfaces as one
			// InvalidOperationException with a clear message.
			var renderers = Attempt.Func(
				() => _request.Outputs.Select(x => x.CreateRenderer()).ToList(),
				ex => new InvalidOperationException(Strings.ComparisonDocumentGenerationActivity_Failed_while_creating_output_renderers, ex));

			// Optimization for reporting only - finalization steps are much faster when certain renderers aren't included.
			_hasFinalizationStage = renderers.Any(x => x.HasFinalizationStage);

			// _hasFinalizationStage is set before returning, so progress scaling is correct from
			// the generator's first event.
			return renderers;
		}

		private void GeneratorOnPageCountDetermined(object sender, PageCountEventArgs eventArgs)
		{
			RootMessageNode.Add(string.Format(
				CultureInfo.CurrentCulture,
				Strings.ComparisonDocumentGenerationActivity_Document_page_count___0_, eventArgs.PageCount), StatusMessageType.Information);

			/*  The actual page count limitation is unknown, the limitation seems to manifest as a failed (timed-out) write procedure
			    for the TableOfContents.xml part of the document.  I'm assuming this is correct because it usually happens above
				more than 5000 pages but not if its below that size.  */
			if (eventArgs.PageCount >= 5000)
			{
				// Only warn about docs for Word documents
				if (_request.Outputs.Any(x => x.DocumentationType == "OpenXml"))
				{
					RootMessageNode.Add(
						Strings.ComparisonDocumentGenerationActivity_Word_output_may_be_unusable_as_the_resolved_document_structure_contains_5000_or_more_pages_,
						StatusMessageType.Warning);
				}
			}
		}

		private void GeneratorOnProgressUpdated(object sender, ProgressEventArgs progressEventArgs)
		{
			if (_hasFinalizationStage)
			{
				// If one of the renderers has a slow finalization step, allow the progress indicator to keep progressing by
				// reserving the last percentage for the finalization step.
				float progress = progressEventArgs.PercentComplete * FinalizationStageFactor;

				base.OnProgressUpdated((int)progress);
			}
			else
			{
				base.OnProgressUpdated(progressEventArgs.PercentComplete);
			}
		}

		/// <summary>
		/// Approximate amount the progress indicator will be scaled down to allow finalization to indicate progress beyond that amount
		/// </summary>
		private const float FinalizationStageFactor = .85f;

		private void GeneratorOnRenderFinalizationStarted(object sender, EventArgs eventArgs)
		{
			var messageNode = RootMessageNode.Add(
				Strings.ComparisonDocumentGenerationActivity_Finalizing_documentation___, StatusMessageType.Information);

			// The long-running notice appears only when a renderer declared a finalization stage,
			// matching the progress scaling.
			if (_hasFinalizationStage)
			{
				messageNode.Add(
					Strings.ComparisonDocumentGenerationActivity_One_or_more_of_the_selected_document_output_types_have_a_long_running_finalization_process_, StatusMessageType.Information);

				messageNode.Add(
					Strings.ComparisonDocumentGenerationActivity_This_process_may_take_a_few_minutes___, StatusMessageType.Information);
			}
		}

		private void GeneratorOnRenderStarted(object sender, EventArgs eventArgs)
		{
			RootMessageNode.Add(Strings.ComparisonDocumentGenerationActivity_Rendering___, StatusMessageType.Information);
		}

		public override bool ShowsProgress
		{
			get { return true; }
		}
	}
}
