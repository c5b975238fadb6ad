/*
 * Pairs a template type with its option dictionary, matching the two arguments
 * TemplateGeneratorFactory.GetTemplateGenerator takes to build a generator.
 */
using System;
using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Transforms.PackData;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.Messages
{
    public class TemplateCreateOptionsDefinedMessage
    {
        public PackDataTransform.TemplateTypeEnum Type { get; set; }

        /// <summary>
        /// Option values are boxed objects; XmlTemplateGenerator reads the
        /// "UseAttributesForColumns" key through Convert.ToBoolean.
        /// </summary>
        public Dictionary<string, object> Options { get; set; }
        public TemplateCreateOptionsDefinedMessage(PackDataTransform.TemplateTypeEnum type, Dictionary<string, object> options)
        {
            Type = type;
            Options = options;
        }
    }
}
