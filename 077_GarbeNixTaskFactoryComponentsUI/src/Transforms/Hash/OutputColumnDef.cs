/*
 * Describes one output column: its ID, name, Hasher.HashType algorithm, the input columns it draws
 * on, and a deletion flag.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Transforms.Hash;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.Hash
{
    internal class OutputColumnDef
    {
        public int Id { get; set; }

        public string Name { get; set; }

        public Hasher.HashType Algorithm { get; set; }

        public List<InputColumnDef> InputColumns { get; set; }

        public bool IsDeleted { get; set; }
    }
}
