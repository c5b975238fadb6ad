/*
 * Turns a ProviderDetail into an icon geometry by passing its UniqueId to the inherited
 * provider-id lookup. A null item gives Geometry.Empty, so the icon draws nothing.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System.Windows.Media;

    /// <summary>
    /// Converts a provider into a geometry for an icon.
    /// </summary>
    public class ProviderDetailGeometryConverter : ProviderGeometryConverterBase<ProviderDetail>
    {
        #region ProviderGeometryConverterBase Implementation

        protected override Geometry GetGeometry(ProviderDetail item)
        {
            if (item != null)
            {
                return this.GetGeometryForProviderUniqueId(item.UniqueId);
            }

            return Geometry.Empty;
        }

        #endregion ## ProviderGeometryConverterBase Implementation ##
    }
}
