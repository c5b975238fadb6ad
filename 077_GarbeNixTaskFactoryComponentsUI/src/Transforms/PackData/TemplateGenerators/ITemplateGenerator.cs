/*
 * Defines a generator that builds a default template string from an SSIS component's metadata, its
 * main input and a list of input mappings.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Models;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Components.UI.Transforms.PackData.TemplateGenerators
{
    public interface ITemplateGenerator
    {
        /// <summary>
        /// Generates the default template
        /// </summary>
        string GenerateTemplate(IDTSComponentMetaData100 metaData, Input mainInput, List<InputMapping> mappings);
    }
}
