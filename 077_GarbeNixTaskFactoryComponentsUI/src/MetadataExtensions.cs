using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;

namespace GarbeNix.TaskFactory.Components.UI
{
    /// <summary>
    /// The extension forms the editors call: custom-property reads and writes through MetadataHelpers, and the copy
    /// of a social endpoint parameter.
    /// </summary>
    internal static class MetadataExtensions
    {
        public static T GetCustomPropertyValueInCollection<T>(this IDTSCustomPropertyCollection100 collection, string name, T defaultValueIfNotFound)
        {
            return MetadataHelpers.GetCustomPropertyValueInCollection(collection, name, defaultValueIfNotFound);
        }

        public static IDTSCustomProperty100 CreateCustomPropertyInCollection<T>(this IDTSCustomPropertyCollection100 collection, string name, string description, T defaultValue, string typeConverter, bool supportsExpression)
        {
            return MetadataHelpers.CreateCustomPropertyInCollection(collection, name, description, defaultValue, typeConverter, supportsExpression);
        }

        public static object Clone(this SocialEndpointParameterWithValue parameter)
        {
            return new SocialEndpointParameterWithValue(parameter.Name, parameter.Value) { Description = parameter.Description };
        }
    }
}
