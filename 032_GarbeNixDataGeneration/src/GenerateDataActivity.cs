/*
 * Runs data generation for one solution as a UI activity that reports progress. The constructor
 * stores the solution and records its connection string and name as activity metadata.
 * RunProcessInternal then builds a GenerateDataEngine, subscribes to its Error and
 * ProgressReported events, and runs GenerateData. Both handlers write to RootMessageNode when it
 * exists and otherwise create a root message through AddRootMessage.
 */
namespace GarbeNix.DataGeneration
{
    using System;
    using GarbeNix.Common.Messages;
    using GarbeNix.DataGeneration.Contracts;
    using GarbeNix.DataGeneration.EventArguments;
    using GarbeNix.DataGeneration.Properties;
    using GarbeNix.UI.Activities;

    public class GenerateDataActivity : ActivityBase, IDisposable
    {
        // ReSharper disable InconsistentNaming

        /// <summary>
        /// The activity unique id.
        /// </summary>
        private static readonly Guid ActivityUniqueId = new Guid("D5E2D128-7CF2-4203-BFE5-7517CEC6A195");

        // ReSharper restore InconsistentNaming

        private bool _isDisposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="GenerateDataActivity"/> class.
        /// </summary>
        /// <param name="solution">The solution.</param>
        public GenerateDataActivity(IDataGenerationSolution solution)
            : base(ActivityUniqueId, FormatTitle(solution))
        {
            // The base arguments are evaluated before this body, so FormatTitle has already thrown
            // for a null solution by the time this line runs.
            if (solution == null) { throw new ArgumentNullException("solution"); }

            this.DataGenerationSolution = solution;
            this.SetConnectionStringMetadata(solution.ConnectionString);
            this.ActivityMetadata["Name"] = solution.Name;
        }

        /// <summary>
        /// The finalizer passes false, and Dispose() suppresses it after an explicit call so
        /// cleanup is not repeated.
        /// </summary>
        ~GenerateDataActivity()
        {
            this.Dispose(false);
        }

        public IDataGenerationSolution DataGenerationSolution { get; private set; }

        /// <summary>
        /// Returning true marks this activity as one that raises progress updates, which
        /// OnProgressReported supplies.
        /// </summary>
        public override bool ShowsProgress
        {
            get { return true; }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool isDisposing)
        {
            if (!this._isDisposed)
            {
            }

            this._isDisposed = true;
        }

        protected override void RunProcessInternal()
        {
            // A new engine is built for each run, and both handlers are attached before
            // GenerateData so events raised during the run reach this activity.
            var engine = new GenerateDataEngine(this.DataGenerationSolution);
            engine.Error += this.DataGenerationEngineOnError;
            engine.ProgressReported += this.OnProgressReported;

            engine.GenerateData();
        }

        private void DataGenerationEngineOnError(object sender, System.IO.ErrorEventArgs errorEventArgs)
        {
            Exception exception = errorEventArgs.GetException();

            // A null exception falls back to the generic support message, which is used only in
            // the branch without a node.
            string message = exception != null
                                 ? exception.Message
                                 : Strings.An_uknown_error_has_occurred___Please_contact_GarbeNix_Support_if_the_problem_persists;

            if (this.RootMessageNode != null)
            {
                // An existing node receives the exception object itself, while the branch without
                // a node receives only its message text.
                if (exception != null)
                {
                    this.RootMessageNode.Add(errorEventArgs.GetException());
                }
                else
                {
                    this.RootMessageNode.Add(Strings.An_uknown_error_has_occurred___Please_contact_GarbeNix_Support_if_the_problem_persists, StatusMessageType.Error);
                }
            }
            else
            {
                this.AddRootMessage(message, StatusMessageType.Error);
            }
        }

        private static string FormatTitle(IDataGenerationSolution solution)
        {
            // This runs while the base-constructor arguments are evaluated, so it is where a null
            // solution is first caught.
            if (solution == null) { throw new ArgumentNullException("solution"); }

            return solution.Name;
        }

        private void OnProgressReported(object sender, DataGenerationProgressEventArgs progressMessage)
        {
            // A null argument is ignored, so neither the percentage nor the message log changes.
            if (progressMessage == null)
            {
                return;
            }

            // The percentage goes to the base progress first, then the status text is logged with
            // StatusMessageType.None rather than as an error.
            this.OnProgressUpdated(progressMessage.PercentComplete);

            if (this.RootMessageNode != null)
            {
                this.RootMessageNode.Add(progressMessage.StatusMessage, StatusMessageType.None);
            }
            else
            {
                this.AddRootMessage(progressMessage.StatusMessage, StatusMessageType.None);
            }
        }
    }
}
