using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    /// <summary>
    /// Container for holding AssemblyItems
    /// </summary>
    public class PushAssemblyContainer
    {
        /// <summary>
        /// Constructor:  PushAssemblyContainer
        /// </summary>
        /// <param name="assemblyParts">Parts of the assembly to be uploaded</param>
        public PushAssemblyContainer(IEnumerable<AssemblyItem> assemblyParts)
        {
            // Null entries are dropped; a null sequence throws ArgumentNullException from Where.
            AssemblyParts = new List<AssemblyItem>(assemblyParts.Where(x => x != null));
            // Defaults to not running after the push.
            RunAfterPush = false;
        }

        /// <summary>
        /// Constructor:  PushAssemblyContainer
        /// </summary>
        /// <param name="assemblyParts">Parts of the assembly to be uploaded</param>
        /// <param name="runAfterPush">Determines if the object runs after the push</param>
        public PushAssemblyContainer(IEnumerable<AssemblyItem> assemblyParts, bool runAfterPush)
        {
            // Null entries are dropped here too, so AssemblyParts never holds null when built by
            // these constructors.
            AssemblyParts = new List<AssemblyItem>(assemblyParts.Where(x => x != null));
            RunAfterPush = runAfterPush;
        }

        /// <summary>
        /// Empty constructor
        /// </summary>
        public PushAssemblyContainer()
        { }

        /// <summary>
        /// Parts of the assembly to be uploaded
        /// </summary>
        public List<AssemblyItem> AssemblyParts { get; set; }

        /// <summary>
        /// Value to determine if the object should be run after the push 
        /// </summary>
        public bool RunAfterPush { get; set; }
    }
}
