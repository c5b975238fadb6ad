/*
 * Sets up a one-input, one-output transform whose output is synchronous with its input. Subclasses
 * change rows in place through the one-argument ProcessBuffer instead of creating output rows. The
 * overrides of ProcessBuffer and FinalizeInput ignore the input ID and forward to that method and
 * to the optional FinalizeBuffer hook.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.Transforms
{
    public abstract class SingleInSingleOutBase : ComponentBase
    {
        protected abstract void ProcessBuffer(PipelineBuffer buffer);

        protected SingleInSingleOutBase() { }

        protected override void SetupComponent()
        {
            // Create 1st Input (Default)
            IDTSInput100 input = ComponentMetaData.InputCollection.New();

            //set the default error behavior for the input
            input.Name = "Input";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Create the 1st Output (Default)
            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();

            // Name the output
            output.Name = "Output";
            output.IsErrorOut = false;
            // MainInput reads index 0, so the input must already exist at this point. Setting
            // SynchronousInputID to its ID makes the output reuse the input's buffers.
            output.SynchronousInputID = MainInput.ID;
            output.ExclusionGroup = 1;
        }

        protected IDTSInput100 MainInput
        {
            get { return ComponentMetaData.InputCollection[0]; }
        }

        protected IDTSOutput100 MainOutput
        {
            get { return ComponentMetaData.OutputCollection[0]; }
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            ProcessBuffer(buffer);
        }

        protected override void FinalizeInput(int inputId)
        {
            FinalizeBuffer();
        }

        /// <summary>
        /// Runs once the input is finalized; empty by default, so subclasses override it only when
        /// they need end-of-input work.
        /// </summary>
        protected virtual void FinalizeBuffer()
        {
        }
    }
}
