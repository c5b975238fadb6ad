/*
 * Carries only the template type for which a template is requested, with no option dictionary
 * attached.
 */
using System;
using GarbeNix.TaskFactory.Components.Transforms.PackData;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages
{
    public class TemplateCreateRequestMessage
    {
          public TemplateCreateRequestMessage(PackDataTransform.TemplateTypeEnum type)
        {
            Type = type;
        }

        public PackDataTransform.TemplateTypeEnum Type { get; set; }
      
    }
}
