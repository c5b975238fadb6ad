namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// A reference resolver for readers whose trees hold no references: it records nothing and creates none.
    /// </summary>
    public class DummyReferenceResolver : IReferenceResolver
    {
        public void AddDeferredReference<T>(T targetObject, string referenceKey, string referenceType, ICarbonObject parentObject)
        {
        }

        public void AddObjectLink<T>(T targetObject, ICarbonObject carbonObject)
        {
        }

        public void CreateReferences()
        {
        }
    }
}
