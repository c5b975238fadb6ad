/*
 * Reads a tabular data package descriptor, a JSON file, to list its resources, describe one
 * resource's columns, or load that resource's CSV data into a grid. Each public call reads and
 * deserializes the descriptor file again. A resource is found by an exact match on its Path, and
 * the same path, taken relative to the descriptor's folder, locates the CSV file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using LumenWorks.Framework.IO.Csv;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Sql.TabularData;

namespace GarbeNix.LegiTest.Core.Helper
{
    public static class TabularDataPackageHelper
    {
        public static IList<TabularDataResource> GetPackageResources(string packageFile)
        {
            TabularDataPackage package = LoadPackage(packageFile);
            return package.Resources;
        }

        private static TabularDataPackage LoadPackage(string packageFile)
        {
            // A null, empty or whitespace-only path throws ArgumentNullException before any file
            // is read.
            if (string.IsNullOrWhiteSpace(packageFile))
            {
                throw new ArgumentNullException(nameof(packageFile));
            }

            string json = File.ReadAllText(packageFile);
            return TabularDataTypeHelper.DeserializeObject<TabularDataPackage>(json);
        }

        public static IList<GridColumn> GetResourceColumns(string packageFile, string resourcePath)
        {
            TabularDataResource resource = GetResource(packageFile, resourcePath);

            // The counter is incremented inside the lambda, so the columns get zero-based ordinals
            // in schema order; for fields Id and Name this yields columns 0 and 1, and ToList runs
            // the query once so the numbering is not repeated.
            int i = 0;
            return
                resource.Schema.Fields.Select(
                    f => new GridColumn(i++, f.Name, TabularDataTypeHelper.GetFieldType(f).FullName)).ToList();
        }

        private static TabularDataResource GetResource(string packageFile, string resourcePath)
        {
            // Only the first resource whose Path equals resourcePath is used; if none matches, the
            // method throws InvalidDataException naming the path.
            TabularDataResource resource =
                LoadPackage(packageFile).Resources.FirstOrDefault(x => x.Path == resourcePath);
            if (resource == null)
            {
                var culture = CultureInfo.CurrentCulture;
                throw new InvalidDataException(string.Format(culture, "Could not find resource '{0}'", resourcePath));
            }
            return resource;
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public static IGrid LoadGrid(string packageFile, string resourcePath)
        {
            if (string.IsNullOrWhiteSpace(packageFile))
            {
                throw new ArgumentNullException(nameof(packageFile));
            }

            if (string.IsNullOrWhiteSpace(resourcePath))
            {
                throw new ArgumentNullException(nameof(resourcePath));
            }

            // For a descriptor at data/package.json and a resource path items.csv, this gives
            // data/items.csv.
            string path = Path.Combine(Path.GetDirectoryName(packageFile), resourcePath);
            TabularDataResource resource = GetResource(packageFile, resourcePath);
            using (var streamReader = new StreamReader(path))
            {
                // The true argument tells the CSV reader that the first row holds the field
                // headers.
                using (var csvReader = new CsvReader(streamReader, true))
                {
                    string[] headers = csvReader.GetFieldHeaders();
                    // Each CSV field is read through the resource schema's field definitions, and
                    // the grid is built before the using blocks dispose both readers.
                    return new Grid(new TabularDataReader(csvReader, resource.Schema.Fields), false);
                }
            }
        }
    }
}
