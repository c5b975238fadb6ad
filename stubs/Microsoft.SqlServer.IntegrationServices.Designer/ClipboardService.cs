// Stand-in for Microsoft.SqlServer.IntegrationServices.Designer.Model.IClipboardService (SSIS designer, SSDT):
// the designer service that tells an editor whether a paste is in progress.
namespace Microsoft.SqlServer.IntegrationServices.Designer.Model
{
    public interface IClipboardService
    {
        /// <summary>True while the designer pastes objects; editors then show no dialog.</summary>
        bool IsPasteActive { get; }
    }
}
