/*
 * Message pairing a template type with the options chosen for it. The option view models in this
 * namespace send it through the default messenger when OK runs.
 */
namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages
{
    using System.Collections.Generic;
    using global::GarbeNix.TaskFactory.Components.Transforms.PackData;

    public class TemplateCreateOptionsDefinedMessage
    {
        public PackDataTransform.TemplateTypeEnum Type { get; set; }

        public Dictionary<string, object> Options { get; set; }

        public TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum type, Dictionary<string, object> options)
        {
            Type = type;
            Options = options;
        }
    }
}
