/*
 * Sets up a component that starts with one input named "Input" and one output named "Output". It
 * grows a new input once every existing input is attached, and it blocks adding or removing
 * outputs. MainInput and MainOutput read index 0 of each collection, so they depend on
 * SetupComponent having run first. A SynchronousInputID of 0 makes the output asynchronous: rows
 * reach it only through buffers the subclass fills, not by flowing through from an input.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Helper;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.Transforms
{
    /// <summary>
    /// Base implementation for transforms which require multiple inputs and sync into a single output
    /// </summary>
    public abstract class MultipleInSingleOutBase : ComponentBase
    {
        protected MultipleInSingleOutBase() {}

        protected override void SetupComponent()
        {
            // Create 1st Input (Default)
            IDTSInput100 input = ComponentMetaData.InputCollection.New();

            //set the default error behavior for the input
            input.Name = "Input";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Create 1st Output (Default)
            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();

            // Name Output
            output.Name = "Output";
            output.IsErrorOut = false;
            output.SynchronousInputID = 0;
            output.ExclusionGroup = 0;
           
        }

        protected IDTSInput100 MainInput
        {
            get { return ComponentMetaData.InputCollection[0]; }
        }

        protected IDTSOutput100 MainOutput 
        {
            get { return ComponentMetaData.OutputCollection[0]; }
        }

        [System.CLSCompliant(false)]
        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            this.PreventInsertOutput();
            return null;
        }

        public override void DeleteOutput(int outputID)
        {
            this.PreventDeleteOutput();
        }

        public override void OnInputPathAttached(int inputID)
        {
            // Returns as soon as any input is still unattached, so a fresh input appears only when
            // all existing ones are in use.
            List<string> usedNames = new List<string>();
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
            {
                if (!input.IsAttached)
                    return;

                usedNames.Add(input.Name);
            }
           
            // New() runs before the right-hand side, so Count already includes the new input and
            // Count - 1 is the number of inputs that existed before it. For example, with one
            // attached input the generator receives 1 and the used name "Input".
            ComponentMetaData.InputCollection.New().Name = NameGenerator.GenerateUniqueName("Input", ComponentMetaData.InputCollection.Count - 1, usedNames);
        }
    }
}
