/*
 * Message that carries only a requested template type and no options. The type can still be
 * reassigned after construction.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages
{
    using GarbeNix.TaskFactory.Components.Transforms.PackData;

    public class TemplateCreateRequestMessage
    {
        public PackDataTransform.TemplateTypeEnum Type { get; set; }

        public TemplateCreateRequestMessage(PackDataTransform.TemplateTypeEnum type)
        {
            Type = type;
        }
    }
}
