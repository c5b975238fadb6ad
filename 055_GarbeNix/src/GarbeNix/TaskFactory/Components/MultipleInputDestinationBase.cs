using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Helper;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Abstract base class for data flow destinations with multiple inputs.
    /// </summary>
    public abstract class MultipleInputDestinationBase : ComponentBase
    {
        protected MultipleInputDestinationBase() 
        {
        }

        /// <summary>
        /// Creates only the first input and no outputs; further inputs are added as paths get
        /// attached.
        /// </summary>
        protected override void SetupComponent()
        {
            // Create 1st Input (Default)
            IDTSInput100 input = ComponentMetaData.InputCollection.New();

            //set the default error behavior for the input
            input.Name = "Input";
            // An error row on this input fails the component rather than being redirected.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // When using ProcessInput with multiple inputs 
            // you NEED to set the HasSideEffects in this case to ensure processing is not moved
            //Source: https://msdn.microsoft.com/en-us/library/microsoft.sqlserver.dts.pipeline.wrapper.idtsinputcolumn100.hassideeffects.aspx
            input.HasSideEffects = true;

        }

        /// <summary>
        /// Always the first input, which SetupComponent creates.
        /// </summary>
        protected IDTSInput100 MainInput
        {
            get { return ComponentMetaData.InputCollection[0]; }
        }

        [System.CLSCompliant(false)]
        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            // Outputs are fixed for a destination, so inserting one is refused and null returned.
            this.PreventInsertOutput();
            return null;
        }

        public override void DeleteOutput(int outputID)
        {
            this.PreventDeleteOutput();
        }

        /// <summary>
        /// Adds a fresh input only when every existing input is attached, so exactly one unattached
        /// input stays available.
        /// </summary>
        public override void OnInputPathAttached(int inputID)
        {
            List<string> usedNames = new List<string>();
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
            {
                // Any unattached input means a free slot already exists; nothing is added.
                if (!input.IsAttached)
                    return;

                usedNames.Add(input.Name);
            }
           

            IDTSInput100 newInput = ComponentMetaData.InputCollection.New();
            // Count minus one is the index of the input just created; usedNames keeps the
            // generated name from clashing with existing ones.
            newInput.Name = NameGenerator.GenerateUniqueName("Input", ComponentMetaData.InputCollection.Count - 1, usedNames);
            // Each added input also needs HasSideEffects so the engine keeps processing it.
            newInput.HasSideEffects = true;
        }
    }
}
