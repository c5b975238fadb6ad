/*
 * Maps a template type to a new generator instance and passes the options through unchanged. Any
 * type value not listed gets the XML generator. A null options dictionary makes each generator's
 * constructor throw ArgumentNullException.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Components.Transforms.PackData;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public static class TemplateGeneratorFactory
    {
        public static ITemplateGenerator GetTemplateGenerator(PackDataTransform.TemplateTypeEnum type, Dictionary<string, object> options)
        {
            switch (type)
            {
                case PackDataTransform.TemplateTypeEnum.Xml:
                    return new XmlTemplateGenerator(options);
                case PackDataTransform.TemplateTypeEnum.Json:
                    return new JsonTemplateGenerator(options);
                case PackDataTransform.TemplateTypeEnum.Delimited:
                    return new DelimitedTemplateGenerator(options);
                default:
                    return new XmlTemplateGenerator(options);
            }
        }
    }
}
