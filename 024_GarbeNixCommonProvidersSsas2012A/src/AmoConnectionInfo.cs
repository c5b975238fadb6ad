namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Security.Permissions;

	/// <summary>
	/// Generates a Carbon object.
	/// </summary>
	[GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoConnectionInfo : AmoExtractBase
    {
        #region Reader Delegate Implementation

        public static ICarbonObject Read(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, 
            IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver,
            int itemIndex, int itemsCount)
        {
			if (carbonObject == null)
			{
				throw new ArgumentNullException("carbonObject");
			}

            ProviderExtractBase.Logger.Info(
                    String.Format(CultureInfo.CurrentCulture, 
                    "Began Processing Object {0}.{1} : ConnectionInfo", 
                                  carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName,
                                  carbonObject.ObjectName));

                        Extract(() =>
                ReadAccessMode(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadAuthenticationScheme(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadBypassAuthorization(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadCatalog(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadCertificate(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadCharacterEncoding(originalObject, carbonObject, filterProvider, reporter, referenceResolver)
                        );
            
            Extract(() =>
                ReadClientCertificateThumbprint(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadCompressionLevel(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadConnectionType(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadConnectTimeout(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadEncryptionPassword(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadExtAuthInfo(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadExtendedProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver)
                        );
            
            Extract(() =>
                ReadIdentityProvider(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadImpersonationLevel(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadInstanceName(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadIntegratedSecurity(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadLocation(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadPacketSize(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadPassword(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadPort(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadProtectionLevel(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadProtocolFormat(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadRestrictCatalog(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadServer(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadSspi(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadTimeout(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadTransportCompression(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadUseExistingFile(originalObject, carbonObject, filterProvider)
                        );
            
            Extract(() =>
                ReadUserID(originalObject, carbonObject, filterProvider)
                        );
            
            ProviderExtractBase.Logger.Info(
                    String.Format(CultureInfo.CurrentCulture, 
                                  "Finished Processing Object {0}", carbonObject.ObjectName));

            return carbonObject;
        }

        #endregion Reader Delegate Implementation

        #region Provider Reader Methods

        private static void ReadAccessMode(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "AccessMode",
                          () => originalObject.AccessMode,
                          filterProvider);
        }
        
        private static void ReadAuthenticationScheme(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "AuthenticationScheme",
                          () => originalObject.AuthenticationScheme,
                          filterProvider);
        }
        
        private static void ReadBypassAuthorization(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "BypassAuthorization",
                          () => originalObject.BypassAuthorization,
                          filterProvider);
        }
        
        private static void ReadCatalog(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Catalog",
                          () => originalObject.Catalog,
                          filterProvider);
        }
        
        private static void ReadCertificate(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Certificate",
                          () => originalObject.Certificate,
                          filterProvider);
        }
        
        private static void ReadCharacterEncoding(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                             carbonObject,
                             "CharacterEncoding",
                             () => originalObject.CharacterEncoding,
                             AmoEncoding.Read,
                             filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadClientCertificateThumbprint(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ClientCertificateThumbprint",
                          () => originalObject.ClientCertificateThumbprint,
                          filterProvider);
        }
        
        private static void ReadCompressionLevel(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "CompressionLevel",
                          () => originalObject.CompressionLevel,
                          filterProvider);
        }
        
        private static void ReadConnectionType(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ConnectionType",
                          () => originalObject.ConnectionType,
                          filterProvider);
        }
        
        private static void ReadConnectTimeout(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ConnectTimeout",
                          () => originalObject.ConnectTimeout,
                          filterProvider);
        }
        
        private static void ReadEncryptionPassword(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "EncryptionPassword",
                          () => originalObject.EncryptionPassword,
                          filterProvider);
        }
        
        private static void ReadExtAuthInfo(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ExtAuthInfo",
                          () => originalObject.ExtAuthInfo,
                          filterProvider);
        }
        
        private static void ReadExtendedProperties(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject(
                             carbonObject,
                             "ExtendedProperties",
                             () => originalObject.ExtendedProperties,
                             AmoListDictionary.Read,
                             filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadIdentityProvider(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "IdentityProvider",
                          () => originalObject.IdentityProvider,
                          filterProvider);
        }
        
        private static void ReadImpersonationLevel(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ImpersonationLevel",
                          () => originalObject.ImpersonationLevel,
                          filterProvider);
        }
        
        private static void ReadInstanceName(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "InstanceName",
                          () => originalObject.InstanceName,
                          filterProvider);
        }
        
        private static void ReadIntegratedSecurity(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "IntegratedSecurity",
                          () => originalObject.IntegratedSecurity,
                          filterProvider);
        }
        
        private static void ReadLocation(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Location",
                          () => originalObject.Location,
                          filterProvider);
        }
        
        private static void ReadPacketSize(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "PacketSize",
                          () => originalObject.PacketSize,
                          filterProvider);
        }
        
        private static void ReadPassword(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Password",
                          () => originalObject.Password,
                          filterProvider);
        }
        
        private static void ReadPort(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Port",
                          () => originalObject.Port,
                          filterProvider);
        }
        
        private static void ReadProtectionLevel(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ProtectionLevel",
                          () => originalObject.ProtectionLevel,
                          filterProvider);
        }
        
        private static void ReadProtocolFormat(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "ProtocolFormat",
                          () => originalObject.ProtocolFormat,
                          filterProvider);
        }
        
        private static void ReadRestrictCatalog(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "RestrictCatalog",
                          () => originalObject.RestrictCatalog,
                          filterProvider);
        }
        
        private static void ReadServer(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Server",
                          () => originalObject.Server,
                          filterProvider);
        }
        
        private static void ReadSspi(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Sspi",
                          () => originalObject.Sspi,
                          filterProvider);
        }
        
        private static void ReadTimeout(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "Timeout",
                          () => originalObject.Timeout,
                          filterProvider);
        }
        
        private static void ReadTransportCompression(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "TransportCompression",
                          () => originalObject.TransportCompression,
                          filterProvider);
        }
        
        private static void ReadUseExistingFile(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "UseExistingFile",
                          () => originalObject.UseExistingFile,
                          filterProvider);
        }
        
        private static void ReadUserID(Microsoft.AnalysisServices.ConnectionInfo originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty(
                          carbonObject,
                          "UserID",
                          () => originalObject.UserID,
                          filterProvider);
        }

        #endregion Provider Reader Methods

        #region Dynamic Children Members

        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.ConnectionInfo originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();

            ProviderExtractBase.Logger.Info(
                String.Format(CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : ConnectionInfo",
                parent.ObjectName));

            Extract(() => BrowseCharacterEncoding(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseExtendedProperties(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(
                String.Format(CultureInfo.CurrentCulture,
                    "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseCharacterEncoding(Microsoft.AnalysisServices.ConnectionInfo originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "CharacterEncoding",
                () => originalObject.CharacterEncoding,
                excludedTypeNames, AmoEncoding.ReadDynamicNodes);
        }
        
        private static void BrowseExtendedProperties(Microsoft.AnalysisServices.ConnectionInfo originalObject, 
            DynamicCarbonObjectNode parent, 
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes,
                "ExtendedProperties",
                () => originalObject.ExtendedProperties,
                excludedTypeNames, AmoListDictionary.ReadDynamicNodes);
        }

        #endregion Dynamic Children Members
    }
}
