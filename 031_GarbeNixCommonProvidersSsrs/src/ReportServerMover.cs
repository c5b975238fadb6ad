/*
 * Copies reports, shared data sources and datasets between two report servers through the
 * ReportingService2010 SOAP client. A caller typically gets copy descriptors from
 * ResolveDependencies, which walks each item's references breadth-first on the source. It may then
 * preview target items that depend on them with CalculateImpact, and pass the descriptors to
 * CopyReports. CopyReports reads every definition from the source first, then writes each item to
 * the target, creating folders as needed, and finally repoints references at the copied items.
 * Whether each server runs in SharePoint integrated mode is read once at construction and changes
 * folder roots and file name extensions throughout. Each public operation keeps its own cache of
 * folder paths already checked, seeded with the root, so a folder is listed or created at most
 * once per call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.ServiceModel;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Helpers;
using GarbeNix.Common.Providers.Ssrs.Models;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService;

namespace GarbeNix.Common.Providers.Ssrs
{
	public class ReportServerMover
	{
		private readonly Uri _sourceServer;
		private readonly Uri _targetServer;

		/// <summary>
		/// Both servers are queried here, so creating a mover makes two SOAP calls, and any failure
		/// from them surfaces from the constructor.
		/// </summary>
		public ReportServerMover( Uri sourceServer, Uri targetServer )
		{
			_sourceServer = sourceServer;
			_targetServer = targetServer;
			IsSourceSharePoint = IsServerSharepoint(_sourceServer);
			IsTargetSharePoint = IsServerSharepoint(_targetServer);
		}

		/// <summary>
		/// Fixed for the object's lifetime; they decide extension handling in CalculateTargetName
		/// and folder resolution in EnsureValidPath.
		/// </summary>
		public bool IsSourceSharePoint { get; }
		public bool IsTargetSharePoint { get; }

		/// <summary>
		/// Opens a short-lived client just for the mode check; DeleteItems calls this once per path
		/// it deletes.
		/// </summary>
		private static bool IsServerSharepoint( Uri server )
		{
			using (var client = HttpClientFactory.CreateNewClient(server))
			{
				return IsServerSharepoint(client);
			}
		}

		private static bool IsServerSharepoint( ReportingService2010SoapClient client )
		{
			Property[] properties;
			client.GetSystemProperties(null, null, out properties);

			// The property name is matched exactly, while the value is compared without regard to
			// case, so "True" and "true" both count; a missing property means native mode.
			Property property = properties.FirstOrDefault(item => item.Name == "SharePointIntegrated");
			if (property != null && property.Value.ToUpperInvariant() == "TRUE") {
				return true;
			}
			return false;
		}

		public IEnumerable<ReportItemWarning> CopyReports( IEnumerable<CatalogItemCopyInfo> catalogItemsToCopy )
		{
			var warnings = new List<ReportItemWarning>();
			// All source definitions are fetched before the target is touched, so an error while
			// reading aborts the whole run with nothing written. Only reports, data sources and
			// datasets get entries; other types are dropped here and never copied.
			Dictionary<CatalogItemCopyInfo,object> itemsToCopy = GetItemDefinitions(catalogItemsToCopy);

			using( ReportingService2010SoapClient targetClient = HttpClientFactory.CreateNewClient( _targetServer ) )
			{
				var validatedPaths = new Dictionary<string,bool> {{"/",true}};

				// Failures are collected and removed after the loop because the dictionary cannot
				// be changed while it is being enumerated.
				var failedItems = new List< CatalogItemCopyInfo >();
				foreach (var item in itemsToCopy)
				{
					CopyItem(targetClient, validatedPaths, item, warnings, failedItems, IsTargetSharePoint);
				}
				
				// Removing failed items matters for the next step: a reference to an item that was
				// not copied keeps its source path instead of pointing at a target path that does
				// not exist.
				foreach( var failedItem in failedItems )
				{
					itemsToCopy.Remove( failedItem );
				}

				foreach( var movedItem in itemsToCopy.Keys )
				{
					// Only reports and datasets have their references rewritten; data sources are
					// written as they are.
					if (movedItem.ItemType != ReportServicesItemType.Report && movedItem.ItemType != ReportServicesItemType.DataSet) continue;
					RewriteDependencies(movedItem, targetClient, itemsToCopy, warnings);
				}
			}

			return warnings;
		}

		/// <summary>
		/// Builds one ItemReference for each entry in Dependencies, which maps a reference name to
		/// a source path. If the referenced item is among the copied items, its target path is
		/// used. For example, {"DS1": "/Src/Sales"} copied to "/Dst/Sales" becomes DS1 -&gt;
		/// "/Dst/Sales". Otherwise the source path is kept, which works only if the same path
		/// exists on the target.
		/// </summary>
		private static void RewriteDependencies(CatalogItemCopyInfo movedItem, ReportingService2010SoapClient targetClient, IDictionary<CatalogItemCopyInfo, object> itemsToMove, ICollection<ReportItemWarning> warnings)
		{
			var items = new List<ItemReference>();
			try
			{
				foreach (var data in movedItem.Dependencies)
				{
					// FirstOrDefault on a dictionary yields a default pair whose Key is null when
					// nothing matches, which is what the next check tests; each lookup scans every
					// copied item.
					KeyValuePair<CatalogItemCopyInfo, object> reference = itemsToMove.FirstOrDefault(item => item.Key.SourceFullPath == data.Value);
					if (reference.Key == null)
					{
						var itemReference = new ItemReference
											{
												Name = data.Key,
												Reference = data.Value
											};
						items.Add(itemReference);
						continue;
					}

					var movedReference = new ItemReference
					{
						Name = data.Key,
						Reference = reference.Key.TargetFullPath
					};
					items.Add(movedReference);
				}
			}
			catch (FaultException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Warning",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.There_was_a_failure_when_retrieving_dependency_information_forXXX_YYY, movedItem.Name, exception.Message),
					ObjectName = movedItem.Name,
					ObjectType = movedItem.ItemType.ToString()
				});
			}
			
			// No call is made when an item has no references. Only the four caught exception types
			// become Failure warnings; anything else thrown by SetItemReferences propagates out of
			// CopyReports.
			if(items.Count > 0)
			{
				try
				{
					targetClient.SetItemReferences(null, movedItem.TargetFullPath, items.ToArray());
				}
				catch (ArgumentNullException exception)
				{
					warnings.Add(new ReportItemWarning
					{
						Severity = "Failure",
						Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_rewrite_dependencies_for_XXX_This_occurs_when_the_data_set___data_source_was_not_moved_as_part_of_the_deployment_operation__and_it_doesn_t_exist_in_the_same_location_on_the_target_server_as_it_does_on_the_source__Internal_error_YYYY, movedItem.Name, exception.Message),
						ObjectName = movedItem.Name,
						ObjectType = movedItem.ItemType.ToString()
					});
				}
				catch (ArgumentException exception)
				{
					warnings.Add(new ReportItemWarning
					{
						Severity = "Failure",
						Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_rewrite_dependencies_for_XXX_This_occurs_when_the_data_set___data_source_was_not_moved_as_part_of_the_deployment_operation__and_it_doesn_t_exist_in_the_same_location_on_the_target_server_as_it_does_on_the_source__Internal_error_YYYY, movedItem.Name, exception.Message),
						ObjectName = movedItem.Name,
						ObjectType = movedItem.ItemType.ToString()
					});
				}
				catch (FormatException exception)
				{
					warnings.Add(new ReportItemWarning
					{
						Severity = "Failure",
						Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_rewrite_dependencies_for_XXX_This_occurs_when_the_data_set___data_source_was_not_moved_as_part_of_the_deployment_operation__and_it_doesn_t_exist_in_the_same_location_on_the_target_server_as_it_does_on_the_source__Internal_error_YYYY, movedItem.Name, exception.Message),
						ObjectName = movedItem.Name,
						ObjectType = movedItem.ItemType.ToString()
					});
				}
				catch (WebException exception)
				{
					warnings.Add(new ReportItemWarning
					{
						Severity = "Failure",
						Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_rewrite_dependencies_for_XXX_This_occurs_when_the_data_set___data_source_was_not_moved_as_part_of_the_deployment_operation__and_it_doesn_t_exist_in_the_same_location_on_the_target_server_as_it_does_on_the_source__Internal_error_YYYY, movedItem.Name, exception.Message),						
						ObjectName = movedItem.Name,
						ObjectType = movedItem.ItemType.ToString()
					});
				}
			}
		}

		/// <summary>
		/// Writes one item to the target and always leaves exactly one warning for it: Information
		/// on success, or Failure plus an entry in failedItems. The cast of item.Value must match
		/// the type chosen in GetItemDefinitions: byte[] for reports and datasets,
		/// DataSourceDefinition for data sources.
		/// </summary>
		private static void CopyItem(ReportingService2010SoapClient targetClient, Dictionary<string, bool> validatedPaths, KeyValuePair<CatalogItemCopyInfo, object> item, ICollection<ReportItemWarning> warnings, ICollection<CatalogItemCopyInfo> failedItems, bool isSharepoint)
		{
			try
			{
				// If the target folder is missing and cannot be created, nothing is written and
				// the item is recorded as a failed item.
				if (EnsureValidPath(targetClient, validatedPaths, item.Key.TargetPath, item.Key.CreatePath, isSharepoint ))
				{
					// Kpi has no case here and would reach the default branch, but
					// GetItemDefinitions never adds Kpi items, so it is not reached from
					// CopyReports.
					switch (item.Key.ItemType)
					{
						case ReportServicesItemType.Unknown:
							break;
						case ReportServicesItemType.SharedDataSet:
							break;
						case ReportServicesItemType.Folder:
							break;
						case ReportServicesItemType.Report:
							CopySsrsObject(targetClient, item.Key, (byte[])item.Value, isSharepoint);
							break;
						case ReportServicesItemType.DataSource:
							// A non-blank connection string on the descriptor replaces the one
							// read from the source by changing the fetched definition in place.
							if (!string.IsNullOrWhiteSpace(item.Key.ConnectionString))
							{
								((DataSourceDefinition) item.Value).ConnectString = item.Key.ConnectionString;
							}
							CopyDataSource(targetClient, item.Key, (DataSourceDefinition)item.Value, isSharepoint);
							break;
						case ReportServicesItemType.DataSet:
							CopySsrsObject(targetClient, item.Key, (byte[])item.Value, isSharepoint);
							break;
						default:
							// This is caught by the ArgumentOutOfRangeException handler below, so
							// an unknown type becomes a Failure warning rather than ending the
							// run.
							throw new ArgumentOutOfRangeException("item", Strings.The_item_s_Key_Item_Type_is_invalid);
					}
				}
				else
				{
					warnings.Add(new ReportItemWarning
					{
						Severity = "Failure",
						Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, item.Key.TargetPath),
						ObjectName = item.Key.Name,
						ObjectType = item.Key.ItemType.ToString()
					});
					failedItems.Add(item.Key);
					// Returning here skips the Information message that follows the successful
					// branch.
					return;
				}

				warnings.Add(new ReportItemWarning
				{
					Severity = "Information",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Copied_XXX_to_YYY, item.Key.Name, item.Key.TargetFullPath),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
			}
			catch (ArgumentOutOfRangeException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Failure",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, exception.Message),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
				failedItems.Add(item.Key);
			}
			catch (ArgumentNullException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Failure",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, exception.Message),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
				failedItems.Add(item.Key);
			}
			catch (ArgumentException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Failure",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, exception.Message),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
				failedItems.Add(item.Key);
			}
			catch (WebException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Failure",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, exception.Message),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
				failedItems.Add(item.Key);
			}
			catch (FaultException exception)
			{
				warnings.Add(new ReportItemWarning
				{
					Severity = "Failure",
					Message = string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.Failed_to_copy_XXX_to_YYY, item.Key.Name, exception.Message),
					ObjectName = item.Key.Name,
					ObjectType = item.Key.ItemType.ToString()
				});
				failedItems.Add(item.Key);
			}
		}

		/// <summary>
		/// Dictionary.Add throws on a key that is already present, so the same descriptor passed
		/// twice stops the call before any copying.
		/// </summary>
		private Dictionary<CatalogItemCopyInfo, object> GetItemDefinitions(IEnumerable<CatalogItemCopyInfo> catalogItemsToCopy)
		{
			var itemsToCopy = new Dictionary<CatalogItemCopyInfo, object>();
			using (ReportingService2010SoapClient client = HttpClientFactory.CreateNewClient(_sourceServer))
			{
				foreach (var copyInfo in catalogItemsToCopy)
				{
					switch (copyInfo.ItemType)
					{
						case ReportServicesItemType.Report:
							itemsToCopy.Add(copyInfo, GetItemDefinition(client, copyInfo.SourceFullPath));
							break;
						case ReportServicesItemType.DataSource:
							itemsToCopy.Add(copyInfo, GetDataSourceDefinition(client, copyInfo.SourceFullPath));
							break;
						case ReportServicesItemType.DataSet:
							itemsToCopy.Add(copyInfo, GetItemDefinition(client, copyInfo.SourceFullPath));
							break;
						case ReportServicesItemType.Unknown:
							break;
						case ReportServicesItemType.SharedDataSet:
							break;
						case ReportServicesItemType.Folder:
							break;
						case ReportServicesItemType.Kpi:
							break;
						default:
							throw new ArgumentOutOfRangeException("catalogItemsToCopy", Strings.The_item_s_Key_Item_Type_is_invalid);
					}
				}
			}
			return itemsToCopy;
		}

		/// <summary>
		/// Splits the path at its last slash and lists the parent non-recursively, then matches the
		/// leaf by exact, case-sensitive name. For example, "/Sales/Q1" gives parent "/Sales" and
		/// name "Q1", and "/Q1" gives parent "/" and name "Q1". A blank path or an empty listing
		/// yields null.
		/// </summary>
		private static CatalogItem RetrieveItem(ReportingService2010SoapClient client, string path)
		{
			if (string.IsNullOrWhiteSpace(path))
			{
				return null;
			}

			int index = path.LastIndexOf("/", StringComparison.Ordinal);
			string basePath = path.Substring(0, (index>0)?index:((path.Length>0)?1:0) );
			string itemName = path.Substring(index + 1);

			CatalogItem[] siblings;
			client.ListChildren( null, basePath, false, out siblings );

			if (siblings == null)
			{
				return null;
			}

			return siblings.FirstOrDefault(item => item.Name == itemName);
		}

		/// <summary>
		/// Walks the path one folder at a time from the server root and reports whether every
		/// folder exists. When createPaths is true, missing folders are created along the way.
		/// Results are stored per full folder path in validatedPaths, both true and false, so later
		/// calls in the same operation skip the server for folders already seen.
		/// </summary>
		private static bool EnsureValidPath(ReportingService2010SoapClient client, Dictionary<string, bool> validatedPaths, string path, bool createPaths, bool isSharepoint )
		{
			var sharedFolder = string.Empty;
			var folderPath = "";

			CatalogItem[] folders;
			client.ListChildren(null, "/", false, out folders);

			if (folders == null)
			{
				return false;
			}

			// In SharePoint mode paths start with a site root that is not "/", so the longest root
			// entry that prefixes the path at a segment boundary is chosen. For example, with
			// roots "/a" and "/ab" and path "/ab/x", "/a" is rejected because the next character
			// is 'b', "/ab" is chosen, and "/x" remains to be walked.
			if( isSharepoint )
			{
				var folderLength = 0;
				foreach( CatalogItem folder in folders )
				{
					string folderName = folder.Path;
					var folderNameLength = folderName.Length;

					if( (path.StartsWith( folderName, StringComparison.OrdinalIgnoreCase)) && (folderNameLength > folderLength ) )
					{
						if( folderNameLength == path.Length || path[folderNameLength] == '/' )
						{
							folderLength = folderNameLength;
							sharedFolder = folderName;
						}
					}
				}

				if( folderLength == 0 )
				{
					return false;
				}

				path = path.Substring( sharedFolder.Length );
				folderPath = sharedFolder;
			}
			else
			{
				folderPath = "/";
			}

			// In SharePoint mode, a path equal to the site root leaves an empty string, which
			// splits into no segments and also returns true below.
			if (path == "/")
			{
				return true;
			}

			var remainingFolders = new Queue<string>(path.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries));

			while (remainingFolders.Count > 0)
			{
				var folder = remainingFolders.Dequeue();
				// Avoids a doubled slash when the current folder is the root "/".
				string newPath = folderPath.EndsWith("/", StringComparison.OrdinalIgnoreCase) ? folderPath + folder : folderPath + "/" + folder;
				
				bool valid;
				if (!validatedPaths.TryGetValue(newPath, out valid))
				{
					// Validate folder existence on server 
					client.ListChildren(null, folderPath, false, out folders);
					// The match is by name only, so a non-folder item with that name also counts
					// as present. This is why callers passing a full item path, like
					// CalculateImpact and DeleteItems, are in effect checking that the item itself
					// exists.
					if (folders.All(item => item.Name != folder))
					{
						if (createPaths)
						{
							CatalogItem folderItem;
							client.CreateFolder(null, folder, folderPath, new Property[0], out folderItem);
						}
						else
						{
							validatedPaths.Add(newPath, false);
							return false;
						}
					}
					valid = true;
					validatedPaths.Add(newPath, true);
				}

				// A path cached as invalid in an earlier call fails at once, without contacting
				// the server.
				if (!valid) { return false; }
				folderPath = newPath;
			}
			return true;
		}

		private static DataSourceDefinition GetDataSourceDefinition(ReportingService2010SoapClient client, string itemPath )
		{
			DataSourceDefinition definition;
			client.GetDataSourceContents(null, itemPath, out definition);
			return definition;
		}

		/// <summary>
		/// Lists items on the target that reference any item about to be overwritten. Passing
		/// TargetFullPath with createPaths false means only items that already exist on the target
		/// are checked and nothing is created. Results are keyed by the dependent item's ID, so an
		/// item depending on several copied items appears once, with each of them in RelatedItems.
		/// </summary>
		public IEnumerable<ImpactedItem> CalculateImpact(IEnumerable<CatalogItemCopyInfo> itemsToCopy)
		{
			if (itemsToCopy == null)
			{
				throw new ArgumentNullException("itemsToCopy");
			}
			var validatedPaths = new Dictionary<string, bool> { { "/", true } };
			var impactedItems = new Dictionary<string, ImpactedItem>();

			using (ReportingService2010SoapClient client = HttpClientFactory.CreateNewClient(_targetServer))
				foreach (CatalogItemCopyInfo item in itemsToCopy)
				{
					if (EnsureValidPath(client, validatedPaths, item.TargetFullPath,false,IsTargetSharePoint))
					{
						CatalogItem[] dependecies;
						client.ListDependentItems(null, item.TargetFullPath, out dependecies);
						foreach (CatalogItem dependency in dependecies)
						{
							ImpactedItem impactedItem;
							if (!impactedItems.TryGetValue(dependency.ID, out impactedItem))
							{
								impactedItem = new ImpactedItem
								{
									Name = dependency.Name,
									Path = dependency.Path,
									ItemType = ReportDeployment2010Provider.ParseEnum(dependency.TypeName)
								};
								impactedItems.Add(dependency.ID, impactedItem);
							}
							impactedItem.RelatedItems.Add(item);
						}
					}
				}

			return impactedItems.Values;
		}

		/// <summary>
		/// Turns the selected items and, transitively, everything they reference into copy
		/// descriptors. Each descriptor's Dependencies maps reference names to source paths, which
		/// RewriteDependencies later uses. The HashSet merges descriptors that CatalogItemCopyInfo
		/// equality treats as equal.
		/// </summary>
		public IEnumerable<CatalogItemCopyInfo> ResolveDependencies(IEnumerable<ReportMetadata> reports, string targetPath)
		{
			if(targetPath == "/")
			{
				// An empty prefix lets CalculateTargetPath produce "/Sales/Q1" instead of
				// "//Sales/Q1" when the root is the target.
				targetPath = string.Empty;
			}
			var resolvedDependecies = new HashSet<CatalogItemCopyInfo>();
			var reportQueue = new QueueSet<ReportMetadata>(reports);
			using (ReportingService2010SoapClient client = HttpClientFactory.CreateNewClient(_sourceServer))
			{
				while (reportQueue.Count > 0)
				{
					ReportMetadata reportMetadata = reportQueue.Dequeue();
					var childCopyInfo = CreateCatalogItemCopyInfo(targetPath, reportMetadata);
					resolvedDependecies.Add(childCopyInfo);

					foreach( var dependecy in ResolveDependencies(client, reportMetadata) )
					{
						// A dependency takes the root folder of the item that referenced it before
						// its target path is computed, so it is placed relative to the same root.
						dependecy.RootFolderPath = reportMetadata.RootFolderPath;
						CatalogItemCopyInfo parentCopyInfo = CreateCatalogItemCopyInfo(targetPath, dependecy);
						childCopyInfo.Dependencies.Add( dependecy.ReferenceName, parentCopyInfo.SourceFullPath );
						// Enqueuing the dependency resolves its own references in a later pass;
						// only direct references are fetched per item.
						reportQueue.Enqueue(dependecy);
					}
				}
			}
			return resolvedDependecies;
		}

		/// <summary>
		/// Every descriptor from ResolveDependencies creates missing target folders and overwrites
		/// existing items.
		/// </summary>
		private CatalogItemCopyInfo CreateCatalogItemCopyInfo( string targetPath, ReportMetadata reportMetadata )
		{
			return new CatalogItemCopyInfo
					{
						CreatePath = true,
						ItemType = reportMetadata.ReportServicesItemType,
						Name = reportMetadata.ReportName,
						OverwriteExisting = true,
						SourceFullPath = reportMetadata.ReportPath,
						TargetFullPath = CalculateTargetPath(targetPath, reportMetadata)
					};
		}

		/// <summary>
		/// Adjusts names between modes: SharePoint stores catalog items as files with extensions,
		/// native mode does not. For example, "/Sales/Q1.rdl" becomes "/Sales/Q1" going from
		/// SharePoint to native, and a native report "/Sales/Q1" becomes "/Sales/Q1.rdl" going to
		/// SharePoint. Names are unchanged when both servers are in the same mode.
		/// </summary>
		private string CalculateTargetName(ReportMetadata reportMetadata)
		{
			string relativePath = reportMetadata.ExtractRelativePath();

			if (IsSourceSharePoint == IsTargetSharePoint)
			{
				return relativePath;
			}
			
			if (IsSourceSharePoint)
			{
				return relativePath.Substring(0, relativePath.LastIndexOf('.'));
			}
			
			if (IsTargetSharePoint)
			{
				switch (reportMetadata.ReportServicesItemType)
				{
					case ReportServicesItemType.Report:
						return relativePath + ".rdl";
					case ReportServicesItemType.DataSource:
						return relativePath + ".rsds";
					case ReportServicesItemType.DataSet:
					case ReportServicesItemType.SharedDataSet:
						return relativePath + ".rsd";
					case ReportServicesItemType.Kpi:
						return relativePath;
					default:
						throw new ArgumentOutOfRangeException("reportMetadata", Strings.The_report_item_type_is_not_supported___Currently__only___rdl____rsds__and___rsd_files_are_supported);
				}
			}
			
			return relativePath;
		}

		/// <summary>
		/// The name's leading slashes are trimmed and it is joined to the prefix with one slash.
		/// For example, "/Dest" and "/Sales/Q1" give "/Dest/Sales/Q1", and "" and "Q1" give "/Q1".
		/// </summary>
		private string CalculateTargetPath(string targetPath, ReportMetadata reportMetadata)
		{
			string name = CalculateTargetName(reportMetadata);
			string trimmedName = name.TrimStart(new[] { '/' });

			return targetPath + "/" + trimmedName;
		}

		/// <summary>
		/// The enum member name is passed as the service's item type string, so Report and DataSet
		/// must match the names CreateCatalogItem expects. A blank folder becomes "/" only on a
		/// native server; in SharePoint mode it is passed unchanged.
		/// </summary>
		private static void CopySsrsObject( ReportingService2010SoapClient targetClient, CatalogItemCopyInfo copyInfo, byte[] definition, bool isSharePoint )
		{
			string folderPath = (string.IsNullOrWhiteSpace(copyInfo.TargetPath) && !isSharePoint) ? "/" : copyInfo.TargetPath;
			targetClient.CreateCatalogItem(null, copyInfo.ItemType.ToString(), copyInfo.TargetName, folderPath, copyInfo.OverwriteExisting, definition, new Property[0], out _, out _);
		}

		/// <summary>
		/// Uses the same folder rule as CopySsrsObject; data sources go through CreateDataSource
		/// with the definition object rather than a byte array.
		/// </summary>
		private static void CopyDataSource( ReportingService2010SoapClient targetClient, CatalogItemCopyInfo copyInfo, DataSourceDefinition definition, bool isSharePoint )
		{
			string folderPath = (string.IsNullOrWhiteSpace(copyInfo.TargetPath) && !isSharePoint) ? "/" : copyInfo.TargetPath;
			targetClient.CreateDataSource(null, copyInfo.TargetName, folderPath, copyInfo.OverwriteExisting, definition, new Property[0], out _);
		}

		private static IEnumerable<ReportMetadata> ResolveDependencies(ReportingService2010SoapClient client, ReportMetadata reportMetadata)
		{
			return GetDependecies(reportMetadata, client);
		}

		private static byte[] GetItemDefinition(ReportingService2010SoapClient client, string itemPath)
		{
			byte[] definition;
			client.GetItemDefinition(null, itemPath, out definition);
			return definition;
		}

		/// <summary>
		/// Deletes only items that already exist on the server: the existence check uses the full
		/// item path without creating folders, and paths that fail it are skipped without any
		/// warning.
		/// </summary>
		public static void DeleteItems(Uri server, IEnumerable<string> itemPaths)
		{
			if(itemPaths == null)
			{
				throw new ArgumentNullException("itemPaths");
			}
			var validatedPaths = new Dictionary<string, bool> { { "/", true } };
			using (ReportingService2010SoapClient client = HttpClientFactory.CreateNewClient(server))
			{
				foreach (string path in itemPaths)
				{
					if(EnsureValidPath(client, validatedPaths, path, false, IsServerSharepoint(server)))
					{
						client.DeleteItem(null, path);
					}
				}
			}
		}

		/// <summary>
		/// Returns the items directly referenced by one item, resolved against the server's
		/// catalog. A referenced item whose path contains the caller's root folder path, compared
		/// without case, takes that root; a null root counts as empty and so matches every item.
		/// </summary>
		internal static IEnumerable<ReportMetadata> GetDependecies(ReportMetadata item, ReportingService2010SoapClient client)
		{
			if(item == null)
			{
				throw new ArgumentNullException("item");
			}
			if(client == null)
			{
				throw new ArgumentNullException("client");
			}
			IEnumerable<ItemReferenceData> referenceDataList = GetAllDependencies(client, item.ReportPath, item.ReportServicesItemType);
			IEnumerable<ReportMetadata> metadata = RetrieveDetailsFromItemReference(client, referenceDataList);
			// The result is used as a list so the RootFolderPath values set below stay on the same
			// objects that are returned.
			var items = metadata as IList<ReportMetadata> ?? metadata.ToList();
			
			foreach (var reportMetadata in items.Where(reportMetadata => (reportMetadata.ReportPath.IndexOf(item.RootFolderPath ?? string.Empty, StringComparison.OrdinalIgnoreCase)) >= 0))
			{
				reportMetadata.RootFolderPath = item.RootFolderPath;
			}

			return items;
		}

		/// <summary>
		/// Each reference path is looked up in its parent folder. References that no longer resolve
		/// are dropped, so they are neither copied nor recorded as dependencies. The reference name
		/// is kept because SetItemReferences matches references by that name.
		/// </summary>
		private static IEnumerable<ReportMetadata> RetrieveDetailsFromItemReference(ReportingService2010SoapClient client, IEnumerable<ItemReferenceData> referenceDataList)
		{
			var items = new List<ReportMetadata>();
			foreach (ItemReferenceData referenceData in referenceDataList)
			{
				CatalogItem reportItem = RetrieveItem(client, referenceData.Reference);
				if (reportItem != null)
				{
					ReportMetadata metadata = ExtractCatalogItemMetadata(reportItem);
					metadata.ReferenceName = referenceData.Name;
					items.Add(metadata);
				}
			}
			return items;
		}

		/// <summary>
		/// Copies the catalog fields into metadata and turns the service's type name into the item
		/// type enum via ReportDeployment2010Provider.ParseEnum.
		/// </summary>
		private static ReportMetadata ExtractCatalogItemMetadata(CatalogItem reportItem)
		{
			return new ReportMetadata
			{
				CreatedBy = reportItem.CreatedBy,
				CreatedDate = reportItem.CreationDate,
				ModifiedBy = reportItem.ModifiedBy,
				ModifiedDate = reportItem.ModifiedDate,
				ReportDescription = reportItem.Description,
				ReportId = reportItem.ID,
				ReportName = reportItem.Name,
				ReportPath = reportItem.Path,
				ReportServicesItemType = ReportDeployment2010Provider.ParseEnum(reportItem.TypeName)
			};
		}

		/// <summary>
		/// Yields only the item's direct references; deeper levels come from the queue in the
		/// public ResolveDependencies.
		/// </summary>
		private static IEnumerable<ItemReferenceData> GetAllDependencies(ReportingService2010SoapClient client, string path, ReportServicesItemType type)
		{
			List<ItemReferenceData> itemReferenceDatas = ReportDeployment2010Provider.GetListOfDirectDependencies(client, path, type);
			var allDependecies = new List<ItemReferenceData>();
			itemReferenceDatas.AddRange(allDependecies);
			return itemReferenceDatas;
		}
	}
}
