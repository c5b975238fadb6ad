namespace App.Support
{
    using System.Collections.Generic;
    using GarbeNix.DocumentGen;

    /// <summary>
    /// A set of document object types, used for the child rules of the document objects.
    /// </summary>
    internal sealed class ObjectTypeSet : HashSet<DocumentObjectType>
    {
    }
}
