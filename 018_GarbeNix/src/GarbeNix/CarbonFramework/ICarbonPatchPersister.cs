namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// The serializer of the carbon patch document (type IXDocumentSerializable).
    /// </summary>
    public interface ICarbonPatchPersister
    {
        /// <summary>
        /// Load a patch with data retreived by the pre-defined method.
        /// </summary>
        /// <returns>The loaded container.</returns>
        CarbonPatchContainer LoadPatch();

        /// <summary>
        /// Save the loaded container.
        /// </summary>
        /// <param name="container">The container to save.</param>
        void SavePatch(CarbonPatchContainer container);
    }
}
