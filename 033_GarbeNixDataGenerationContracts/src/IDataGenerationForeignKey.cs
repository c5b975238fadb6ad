/*
 * Read-only link from a child column to a parent column, with an ordinal position and the parent
 * constraint's name; reading it from XML also needs the solution.
 */
using System.Xml.Linq;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Messages;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGenerationForeignKey : IXElementSerializable
    {
        IDataGenerationColumn ChildColumn { get; }

        string Name { get; }

        int OrdinalPosition { get; }

        IDataGenerationColumn ParentColumn { get; }

        string ParentConstraintName { get; }

        void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution);
    }
}
