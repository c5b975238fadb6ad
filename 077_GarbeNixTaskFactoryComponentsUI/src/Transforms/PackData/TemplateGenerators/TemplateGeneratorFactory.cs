/*
 * Maps a template type to its generator and passes the option dictionary through unchanged; the
 * JSON and XML generator constructors throw on null options.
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
                // Any value other than Xml, Json or Delimited falls back to the XML generator
                // instead of failing.
                default:
                    return new XmlTemplateGenerator(options);
            }
        }
    }
}
