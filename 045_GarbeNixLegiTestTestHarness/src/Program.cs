/*
 * Generates NUnit tests from a stored test suite and also exercises loading, sorting, saving and
 * comparing SQL result grids. Main reads a serialized suite, builds a generation target that
 * compiles C# into an assembly, and prints each logged message to the console. ExecuteQuery feeds
 * the grid helpers by reading one query over the shared connection string into a GridCollection.
 * DataComparisonTest sorts and round-trips one result through a file, maps its columns onto a
 * second, reordered query, and reads back the difference log that the comparer writes.
 */
using System;
using System.CodeDom.Compiler;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;

using Microsoft.CSharp;

using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.CodeGeneration;
using GarbeNix.LegiTest.CodeGeneration.NUnit;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.DataComparison.Aggregation;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.TestHarness
{
	/// <summary>
	/// The main program class for the test harness.
	/// </summary>
	[ExcludeFromCodeCoverage]
	internal class Program
	{
		/// <summary>
		/// Windows authentication is used, so database access runs under the account of the running
		/// process.
		/// </summary>
		private const string TestConnectionString = @"Server=.\sql2k12;Initial Catalog=DocxPressBrowserService;Integrated Security=true;";
		/// <summary>
		/// Yields twelve columns; index 4 is PathId cast to bigint, the key that the sorts and key
		/// mappings below use, and index 2 is PathHashCode modulo 10.
		/// </summary>
		private const string TestQuery = @"SELECT [SolutionItemId], [PathHashCode], [PathHashCode] % 10, [Path], convert(bigint, [PathId]), [ParentPathId], [ObjectName], [ObjectType], [Hierarchy], [SolutionItemRowId], [ObjectNameHash], [ObjectTypeHash] FROM [BrowserService].[CarbonObjectPaths] INNER JOIN [BrowserService].[CarbonObjects] ON [BrowserService].[CarbonObjects].[PathId] = [BrowserService].[CarbonObjectPaths].[RowId] where [PathId] % 10000 <> 1 order BY convert(bigint, [PathId])";

		private static void Main()
		{
			ITestSuite suite = TestSuiteSerializer.Deserialize(@"C:\Users\devuser\Documents\Visual Studio 2013\Projects\LegiTestProject1\LegiTestProject1\TestSuiteNew.legitest", true);

			// The provider is passed as a factory, so the target can create a fresh
			// CSharpCodeProvider each time it calls it.
			IGenerationTarget target = new AssemblyGenerationTarget(new NUnitTestDecorator(), new NUnitAssertEmitter(), () => new CSharpCodeProvider());
			// The handler is attached before Generate so that messages raised during generation
			// are printed as "Level: Message".
			target.MessageLogged += (sender, args) => { Console.WriteLine("{0}: {1}", args.Level, args.Message); };
			TestSuiteGenerator.Generate(suite, target, "GeneratedTests", false);
		}

		private static void SerDeTest()
		{
			ITestSuite suite = TestSuiteSerializer.Deserialize(@"C:\stuff\stored\testSuite.xml", false);

			// Unlike Main, this target is given an output directory in place of compiling an
			// assembly.
			IGenerationTarget target = new ProjectGenerationTarget(new NUnitTestDecorator(), new NUnitAssertEmitter(), () => new CSharpCodeProvider(), @"C:\Stuff\Gen2");

			TestSuiteGenerator.Generate(suite, target, "namespace", false);
		}

		private static void ReadFile()
		{
			GridCollection grids = ExecuteQuery(TestQuery);
			// Sorts the first grid on column 4, the bigint PathId, before it is written out.
			grids[0].Sort(new[] { new GridSortKey(4, false) });
			grids.WriteToFile(@"C:\stuff\grids.dat");
		}

		private static ComparisonManifest CreateComparisonManifest()
		{
			ComparisonManifest manifest = new ComparisonManifest();
			manifest.KeyColumnMappings.Add(new KeyColumnMapping(new GridSortKey(4, false), new GridSortKey(4, false)));

			// Maps columns 0 to 11 one-to-one but skips 4, which is already the key, giving eleven
			// exact-value mappings.
			for (int i = 0; i < 12; ++i)
			{
				if (i == 4) continue;

				manifest.ComparisonColumnMappings.Add(new ComparisonColumnMapping(i, i, ValueComparisonType.ExactValue, string.Empty, null, null));
			}

			return manifest;
		}

		private static void GridLoadTest()
		{
			Stopwatch watch = new Stopwatch();

			watch.Start();
			// The provider is named by its invariant name rather than built through ExecuteQuery.
			GridCollectionLoader.LoadGrid("System.Data.SqlClient", TestConnectionString, TestQuery, false, 0);

			watch.Stop();
		}

		private static void DataComparisonTest()
		{
			GridCollection first = ExecuteQuery(TestQuery);

			// Reorders the columns, so PathId moves to index 2 and SolutionItemId to index 3, and
			// alters index 4: a PathHashCode of 300 becomes 301 while 301 stays 301. The filter
			// drops PathId % 10000 = 0 instead of 1, so the two row sets also differ.
			GridCollection second = ExecuteQuery(@"SELECT [PathHashCode] % 10, [Path], convert(bigint, [PathId]), [SolutionItemId], CASE WHEN [PathHashCode] % 100 = 0 THEN [PathHashCode] + 1 ELSE [PathHashCode] END, [ParentPathId], [ObjectName], [ObjectType], [Hierarchy], [SolutionItemRowId], [ObjectNameHash], [ObjectTypeHash] FROM [BrowserService].[CarbonObjectPaths] INNER JOIN [BrowserService].[CarbonObjects] ON [BrowserService].[CarbonObjects].[PathId] = [BrowserService].[CarbonObjectPaths].[RowId] where [PathId] % 10000 <> 0 order BY [PathHashCode] % 7 DESC, [PathHashCode], [PathId] DESC");

			first[0].Sort(new[] { new GridSortKey(4, false), new GridSortKey(5, false), new GridSortKey(6, false) });

			first.WriteToFile(@"C:\stuff\grids.dat");

			GridCollection reloaded = GridCollection.ReadFromFile(@"C:\stuff\grids.dat", false);
			reloaded[0].Sort(new[] { new GridSortKey(4, false), new GridSortKey(5, false), new GridSortKey(6, false) });

			// Re-sorts the in-memory grid with columns 5 and 6 swapped in priority, so it no
			// longer matches the reloaded copy's order.
			first[0].Sort(new[] { new GridSortKey(4, false), new GridSortKey(6, false), new GridSortKey(5, false) });

			// Each mapping pairs a column of the first grid with one of the second: 0 goes to 3, 1
			// to the altered hash at 4, 2 to 0, 3 to 1, and the key 4 to 2, while 5 through 11
			// keep their places. Column 11 is also compared as an average within a fixed tolerance
			// of 50.
			ComparisonManifest compman = new ComparisonManifest()
				{
					KeyColumnMappings =
					{
					new KeyColumnMapping(new GridSortKey(4, false), new GridSortKey(2, false))
				},
				ComparisonColumnMappings =
					{
						new ComparisonColumnMapping(0, 3, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(1, 4, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(2, 0, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(3, 1, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(5, 5, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(6, 6, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(7, 7, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(8, 8, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(9, 9, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(10, 10, ValueComparisonType.ExactValue, string.Empty, null, null),
						new ComparisonColumnMapping(11, 11, ValueComparisonType.ExactValue, string.Empty, null, null)
					},
				AggregateComparisonColumnMappings =
					{
						new AggregatedComparisonColumnMapping(11, 11, ValueComparisonType.WithinFixedTolerance, "<Average fixedTolerance=\"50\" />", AggregationType.Average, null, null)
					}
				};

			using (GridComparer compare = new GridComparer(compman, first[0], second[0]))
			{
				using (DifferenceLogger logger = compare.Compare())
				{
					// The logger's data file is copied out while the logger is still open, then
					// read back from the copy.
					File.Copy(logger.DataFileName, @"C:\Stuff\diffs.dat", true);
					DifferenceLog.ReadFrom(@"C:\Stuff\diffs.dat");
				}
			}
		}

		private static GridCollection ExecuteQuery(string query)
		{
			using (var connection = new SqlConnection(TestConnectionString))
			{
				connection.Open();

				using (var command = new SqlCommand(query, connection))
				{
					using (SqlDataReader reader = command.ExecuteReader())
					{
						// Returning inside the using blocks still disposes the reader, command and
						// connection once the GridCollection constructor returns.
						return new GridCollection(reader, false);
					}
				}
			}
		}
	}
}
