namespace Garvibex.SchemaEngine.Container {
    [System.CodeDom.Compiler.GeneratedCode("XmlSerializer", "1")]
    [System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage]
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        private string id17_SysExternalDataSource;
        private string id413_DatabaseID;
        private string id369_IsActiveForBeginDialog;
        private string id336_ScopeType;
        private string id222_Item;
        private string id105_ReferencedFullTextIndexes;
        private string id230_ArrayOfSysStatisticsColumn;
        private string id170_ReferencedColumnID;
        private string id64_SysXMLIndex;
        private string id264_DestinationID;
        private string id68_SysObject;
        private string id126_CertificateName;
        private string id245_EventNotificationEvent;
        private string id143_IsUserProcedure;
        private string id143_UsesNativeCompilation;
        private string id393_IsComputed;
        private string id437_IsBrokerEnabled;
        private string id48_SysRoute;
        private string id100_SysDatabasePrincipal;
        private string id82_SysUniqueConstraint;
        private string id114_FullTextIndexColumns;
        private string id388_ServiceContractMessageUsages;
        private string id147_HasInsteadOfTrigger;
        private string id283_UsingXmlIndexID;
        private string id43_SysPartitionScheme;
        private string id261_IsSentByTarget;
        private string id334_PlanGuideID;
        private string id42_SysFullTextCatalog;
        private string id361_Thumbprint;
        private string id408_TypeTableObjectID;
        private string id408_IsMemoryOptimized;
        private string id367_AttestedBy;
        private string id178_IsFirst;
        private string id13_OriginalSource;
        private string id392_IdentityIncrement;
        private string id338_ScopeBatch;
        private string id40_SysFullTextStopList;
        private string id182_Item;
        private string id317_IsVisible;
        private string id325_Priority;
        private string id92_SysScalarFunction;
        private string id224_Item;
        private string id341_SystemTypeID;
        private string id129_LobDataSpaceID;
        private string id95_SysStoredProcedure;
        private string id284_SecondaryType;
        private string id190_IsEnqueueEnabled;
        private string id366_PublicKey;
        private string id347_IsAssemblyType;
        private string id173_AssemblyClass;
        private string id297_StatisticsNorecompute;
        private string id49_SysBrokerPriority;
        private string id441_Text;
        private string id2_Item;
        private string id246_Item;
        private string id287_StatsID;
        private string id52_SysBinding;
        private string id5_Name;
        private string id268_ReferencedAssemblyID;
        private string id139_IsUserRule;
        private string id421_IsAutoUpdateStatsOn;
        private string id137_ContainsFullTextIndexReference;
        private string id206_SysPartitionSchemeDestination;
        private string id67_SysExtendedProperty;
        private string id26_SysRoleMember;
        private string id254_DatabaseServerVersion;
        private string id319_IsUserDefined;
        private string id231_DataCompression;
        private string id155_IsDescendingKey;
        private string id251_SpatialIndexGridDensity;
        private string id414_SnapshotIsolationState;
        private string id55_SysColumnDefaultBinding;
        private string id326_RouteID;
        private string id433_IsLocalCursorDefault;
        private string id168_SysForeignKeyConstraintColumn;
        private string id234_ArrayOfSysAssemblyReference;
        private string id269_StatsColumnID;
        private string id348_IsBinaryOrdered;
        private string id45_SysAssemblyType;
        private string id214_Item;
        private string id14_Item;
        private string id258_PropertyDescription;
        private string id420_IsAutoCreateStatsOn;
        private string id172_AssemblyID;
        private string id381_CreatorSid;
        private string id288_AutoCreated;
        private string id406_IsReadOnly;
        private string id53_SysTypeDefaultBinding;
        private string id307_Level2Grid;
        private string id122_Type;
        private string id58_SysDDLTrigger;
        private string id102_SysApplicationRole;
        private string id90_SysTableFunction;
        private string id89_SysSystemStoredProcedure;
        private string id252_Item;
        private string id96_SysRule;
        private string id61_SysSpatialIndex;
        private string id130_FilestreamDataSpaceID;
        private string id50_SysAssemblyFile;
        private string id415_IsReadCommittedSnapshotOn;
        private string id8_DatabaseCollationName;
        private string id233_AssemblyPermissionSet;
        private string id385_ServiceID;
        private string id332_RemotePrincipalID;
        private string id275_State;
        private string id132_IsUserTable;
        private string id132_Durability;
        private string id132_IsMemoryOptimized;
        private string id292_StatisticsColumns;
        private string id384_XmlCollectionID;
        private string id289_UserCreated;
        private string id390_IsIdentity;
        private string id198_CacheSize;
        private string id260_IsSentByInitiator;
        private string id185_IsDescending;
        private string id146_IsUserView;
        private string id33_SysServiceContract;
        private string id140_IsRecompiled;
        private string id153_IndexColumnID;
        private string id354_Item;
        private string id186_MaxReaders;
        private string id294_IsPrimaryKey;
        private string id382_EventNotificationEventTypes;
        private string id237_Item;
        private string id240_ArrayOfSysFullTextStopWord;
        private string id235_PlanGuideScopeType;
        private string id72_SysAssemblyProgrammableObject;
        private string id200_SysSubEntry;
        private string id227_ArrayOfSysDMLTriggerEvent;
        private string id11_DatabaseName;
        private string id184_OrderColumnID;
        private string id243_SymmetricKeyAlgorithm;
        private string id301_TessellationScheme;
        private string id41_SysDatabase;
        private string id373_ExpiryDate;
        private string id311_AssemblyDDLTriggerEvents;
        private string id47_SysRemoteServiceBinding;
        private string id438_IsDateCorrelationOn;
        private string id192_StartValue;
        private string id370_IssuerName;
        private string id345_CollationName;
        private string id51_SysAssembly;
        private string id400_ParameterID;
        private string id216_DatabaseObjectClass;
        private string id99_SysTable;
        private string id256_PropertySetGuid;
        private string id65_SysAttachableProperty;
        private string id355_IsDefault;
        private string id37_SysSymmetricKey;
        private string id337_ScopeObjectID;
        private string id248_ArrayOfSysServiceContractUsage;
        private string id117_TypeColumnID;
        private string id379_ParentID;
        private string id306_Level1Grid;
        private string id432_IsCursorCloseOnCommitOn;
        private string id396_IsPersisted;
        private string id386_ServiceQueueID;
        private string id357_Path;
        private string id151_PrimaryKeyConstraintColumns;
        private string id16_SysServerPrincipal;
        private string id315_ClrName;
        private string id19_SysComment;
        private string id316_PermissionSet;
        private string id24_Item;
        private string id86_SysPrimaryKeyConstraint;
        private string id118_LanguageID;
        private string id310_CellsPerObject;
        private string id380_ServiceName;
        private string id232_ArrayOfSysIndexColumn;
        private string id387_ServiceContractUsages;
        private string id166_ReferencedObjectID;
        private string id157_PartitionOrdinal;
        private string id344_Scale;
        private string id389_IsRowguidcol;
        private string id296_IsHypothetical;
        private string id418_IsAutoCloseOn;
        private string id428_IsConcatNullYieldsNullOn;
        private string id410_RolePrincipalID;
        private string id257_PropertyIntID;
        private string id207_Item;
        private string id110_ChangeTrackingState;
        private string id84_SysDefaultConstraint;
        private string id106_ObjectID;
        private string id116_ColumnID;
        private string id180_DMLTriggerEvents;
        private string id377_KeyGuid;
        private string id238_DataSpaceType;
        private string id93_SysView;
        private string id244_EventNotificationClass;
        private string id176_SysAssemblyDMLTriggerEvent;
        private string id104_SysFullTextIndex;
        private string id208_SysAssemblyReference;
        private string id131_UsesAnsiNulls;
        private string id228_ArrayOfSysDDLTriggerEvent;
        private string id124_LoginName;
        private string id75_SysAssemblyStoredProcedure;
        private string id255_PropertyName;
        private string id443_ServerID;
        private string id175_AssemblyDMLTriggerEvents;
        private string id181_SysDMLTriggerEvent;
        private string id177_EventType;
        private string id145_WithCheckOption;
        private string id417_PageVerifyOption;
        private string id17_SysLinkedServer;
        private string id111_StoplistID;
        private string id277_IsUnique;
        private string id402_IsCursorRef;
        private string id183_Item;
        private string id87_SysDefinableObject;
        private string id353_BoundaryValueOnRight;
        private string id247_ServiceMessageTypeValidation;
        private string id138_IsUserDefault;
        private string id164_DeleteReferentialAction;
        private string id107_UniqueIndexID;
        private string id204_SysEventNotificationEventType;
        private string id364_Sid;
        private string id223_DMLTriggerEvent;
        private string id187_ActivationProcedure;
        private string id272_MinorID;
        private string id327_BrokerInstance;
        private string id249_Item;
        private string id188_IsActivationEnabled;
        private string id77_SysTableChildDefinableObject;
        private string id250_SpatialIndexCoordinateType;
        private string id121_DefaultSchemaID;
        private string id356_PartitionSchemeDestinations;
        private string id78_SysDMLTrigger;
        private string id376_KeyAlgorithm;
        private string id422_IsAutoUpdateStatsAsyncOn;
        private string id303_BoundingBoxYmin;
        private string id142_ExecuteAsPrincipalID;
        private string id217_XMLIndexSecondaryType;
        private string id412_ReferencedID;
        private string id1_SchemaContainerData;
        private string id156_IsIncludedColumn;
        private string id321_FileID;
        private string id322_PriorityID;
        private string id20_SysFullTextPropertyList;
        private string id97_SysDefault;
        private string id23_SysExecutableColumnDependency;
        private string id394_IsFilestream;
        private string id239_Item;
        private string id133_BaseObjectName;
        private string id352_FunctionID;
        private string id125_AsymmetricKeyName;
        private string id179_IsLast;
        private string id295_IsUniqueConstraint;
        private string id424_IsAnsiNullsOn;
        private string id31_SysColumn;
        private string id342_MaxLength;
        private string id290_NoRecompute;
        private string id320_AssemblyReferences;
        private string id101_SysDatabaseUser;
        private string id312_DDLTriggerEvents;
        private string id22_SysDatabaseEntry;
        private string id94_SysReplicationFilterProcedure;
        private string id314_DefaultObjectID;
        private string id12_DefaultSchemaName;
        private string id411_ReferencingID;
        private string id435_IsDbChainingOn;
        private string id169_ConstraintColumnID;
        private string id194_MinimumValue;
        private string id328_Lifetime;
        private string id266_BoundaryID;
        private string id120_OwningPrincipalID;
        private string id318_Content;
        private string id305_BoundingBoxYmax;
        private string id202_SysServiceContractMessageUsage;
        private string id330_MirrorAddress;
        private string id163_KeyIndexID;
        private string id350_ProgID;
        private string id220_ForeignKeyReferentialAction;
        private string id21_SysDatabaseProperty;
        private string id150_IsTableConstraint;
        private string id282_AllowPageLocks;
        private string id279_FillFactor;
        private string id76_SysTableChildObject;
        private string id365_StringSid;
        private string id274_PermissionName;
        private string id299_IndexColumns;
        private string id27_SysSchema;
        private string id10_ServerName;
        private string id195_MaximumValue;
        private string id213_ArrayOfSysEntry;
        private string id285_HasFilter;
        private string id226_Item;
        private string id70_SysServiceQueue;
        private string id359_FullTextStopWords;
        private string id218_Item;
        private string id221_Item;
        private string id119_PrincipalID;
        private string id199_UserTypeID;
        private string id154_KeyOrdinal;
        private string id112_DataSpaceID;
        private string id302_BoundingBoxXmin;
        private string id276_IndexID;
        private string id215_ArrayOfSysFullTextIndexColumn;
        private string id335_QueryText;
        private string id3_ObjectEntryList;
        private string id331_RemoteServiceBindingID;
        private string id109_IsEnabled;
        private string id212_SysAssemblyDDLTriggerEvent;
        private string id79_SysAssemblyDMLTrigger;
        private string id56_SysTypeRuleBinding;
        private string id29_SysFileGroup;
        private string id98_SysSynonym;
        private string id399_IsIDNotForReplication;
        private string id360_AsymmetricKeyID;
        private string id329_Address;
        private string id419_IsAutoShrinkOn;
        private string id313_RuleObjectID;
        private string id265_DestinationDataSpaceID;
        private string id113_PropertyListID;
        private string id291_IsIndexStatistics;
        private string id205_SysFullTextStopWord;
        private string id298_IsUserIndex;
        private string id298_IsColumnStore;
        private string id351_AssemblyQualifiedName;
        private string id18_SysCollation;
        private string id88_SysUserSystemStoredProcedure;
        private string id444_DataSource;
        private string id430_IsQuotedIdentifierOn;
        private string id35_SysServiceMessageType;
        private string id423_IsAnsiNullDefaultOn;
        private string id375_SymmetricKeyID;
        private string id103_SysDatabaseRole;
        private string id158_IsDisabled;
        private string id32_SysXMLSchemaCollection;
        private string id440_FullTextPropertyListEntrys;
        private string id83_SysDefinableConstraint;
        private string id203_SysServiceContractUsage;
        private string id128_ParentObjectID;
        private string id363_KeyLength;
        private string id44_SysPartitionFunction;
        private string id81_SysForeignKeyConstraint;
        private string id225_DDLTriggerEvent;
        private string id339_Parameters;
        private string id425_IsAnsiPaddingOn;
        private string id115_SysFullTextIndexColumn;
        private string id267_Value;
        private string id333_IsAnonymousOn;
        private string id270_Class;
        private string id123_IsFixedRole;
        private string id127_SchemaID;
        private string id378_ParentClass;
        private string id148_IsUserFunction;
        private string id174_AssemblyMethod;
        private string id159_IsNotForReplication;
        private string id409_MemberPrincipalID;
        private string id346_IsNullable;
        private string id236_DatabasePermissionState;
        private string id108_FulltextCatalogID;
        private string id34_SysService;
        private string id62_SysIndex;
        private string id304_BoundingBoxXmax;
        private string id167_ForeignKeyConstraintColumns;
        private string id219_Item;
        private string id191_IsRetentionEnabled;
        private string id201_SysFullTextPropertyListEntry;
        private string id73_SysAssemblyTableFunction;
        private string id308_Level3Grid;
        private string id281_AllowRowLocks;
        private string id74_SysAssemblyScalarFunction;
        private string id136_IsSchemaBound;
        private string id60_SysIndexObject;
        private string id340_Hints;
        private string id293_IsClustered;
        private string id436_IsParameterizationForced;
        private string id196_IsCycling;
        private string id398_IsColumnSet;
        private string id323_LocalServiceID;
        private string id197_IsCached;
        private string id442_IsEncrypted;
        private string id165_UpdateReferentialAction;
        private string id59_SysAssemblyDDLTrigger;
        private string id6_ServerType;
        private string id397_IsSparse;
        private string id30_SysParameter;
        private string id273_GranteePrincipalID;
        private string id209_SysIndexColumn;
        private string id15_SysSystemProcedureParameter;
        private string id262_ServiceContractID;
        private string id141_NullOnNullInput;
        private string id362_Algorithm;
        private string id36_SysEventNotification;
        private string id25_SysExecutableDependency;
        private string id368_CertificateID;
        private string id403_HasDefaultValue;
        private string id229_DatabasePrincipalType;
        private string id401_IsOutput;
        private string id395_IsXmlDocument;
        private string id57_SysDefinableEntry;
        private string id426_IsAnsiWarningsOn;
        private string id171_IsInsteadOfTrigger;
        private string id391_IdentitySeed;
        private string id259_MessageTypeID;
        private string id69_SysSequence;
        private string id46_SysPlanGuide;
        private string id66_SysPermission;
        private string id4_SysEntry;
        private string id152_SysPrimaryKeyConstraintColumn;
        private string id407_IsTableType;
        private string id9_ServiceBrokerGUID;
        private string id9_IsAzure;
        private string id439_IsHonorBrokerPriorityOn;
        private string id404_DefaultValue;
        private string id149_IsSystemNamed;
        private string id193_Increment;
        private string id91_SysInlineTableFunction;
        private string id431_IsRecursiveTriggersOn;
        private string id54_SysColumnRuleBinding;
        private string id429_IsNumericRoundabortOn;
        private string id162_SysUniqueConstraintColumn;
        private string id144_HasOpaqueMetadata;
        private string id80_SysConstraint;
        private string id286_FilterDefinition;
        private string id324_RemoteServiceName;
        private string id343_Precision;
        private string id134_Definition;
        private string id349_IsFixedLength;
        private string id271_MajorID;
        private string id135_UsesQuotedIdentifier;
        private string id242_AsymmetricKeyAlgorithm;
        private string id241_PrivateKeyEncryptionType;
        private string id161_UniqueConstraintColumns;
        private string id434_IsTrustworthyOn;
        private string id63_SysStatistics;
        private string id28_SysType;
        private string id85_SysCheckConstraint;
        private string id427_IsArithabortOn;
        private string id211_SysDDLTriggerEvent;
        private string id210_SysStatisticsColumn;
        private string id160_ParentColumnID;
        private string id383_Validation;
        private string id278_IgnoreDupKey;
        private string id280_IsPadded;
        private string id39_SysAsymmetricKey;
        private string id309_Level4Grid;
        private string id189_IsReceiveEnabled;
        private string id372_Subject;
        private string id405_IsReadonly;
        private string id7_ServerVersion;
        private string id38_SysCertificate;
        private string id71_SysAggregateFunction;
        private string id300_SpatialIndexType;
        private string id253_DatabaseServerType;
        private string id374_StartDate;
        private string id263_Stopword;
        private string id371_CertSerialNumber;
        private string id416_RecoveryModel;
        private string id358_IsAccentSensitivityOn;
        private string id76_SysDatabaseScopedCredential;
        private string id14_SysRemoteDatabase;
        private string id15_SysSecurityPolicy;
        private string id16_SysExternalFileFormat;
        private string id78_SysExternalTable;
        private string id152_SysSecurityPredicate;
        private string id174_TemporalType;
        private string id175_PeriodType;
        private string id213_EncryptionType;
        private string id214_GeneratedAlwaysType;
        private string id215_PredicateType;
        private string id220_IsValid;
        private string id221_SecurityPredicateId;
        private string id222_TargetObjectId;
        private string id223_PredicateDefinition;
        private string id224_Operation;
        private string id259_IsRemoteDataArchiveEnabled;
        private string id260_HistoryTableId;
        private string id261_PeriodName;
        private string id262_PeriodStartColumnId;
        private string id263_PeriodEndColumnId;
        private string id264_RemoteDatabaseId;
        private string id265_RemoteTableName;
        private string id266_Item;
        private string id292_DataSourceId;
        private string id293_FileFormatId;
        private string id294_Location;
        private string id295_RejectType;
        private string id296_RejectValue;
        private string id297_RejectSampleValue;
        private string id298_DistributionType;
        private string id299_ShardingColId;
        private string id300_RemoteSchemaName;
        private string id301_RemoteObjectName;
        private string id302_CredentialId;
        private string id303_CredentialIdentity;
        private string id488_Item;
        private string id489_ColumnEncryptionKeyId;
        private string id490_EncryptionAlgorithmName;
        private string id491_IsHidden;
        private string id492_IsMasked;
        private string id493_MaskingFunction;
        private string id501_DataSourceType;
        private string id502_ResourceManagerLocation;
        private string id503_ShardMapName;
        private string id504_FormatType;
        private string id505_FieldTerminator;
        private string id506_StringDelimiter;
        private string id507_DateFormat;
        private string id508_UseTypeDefault;
        private string id509_SerdeMethod;
        private string id510_RowTerminator;
        private string id511_Encoding;
        private string id512_UsesDatabaseCollation;
        private string id513_SecurityPredicates;
        private string id514_RemoteDatabaseName;
        private string id515_FederatedServiceAccount;
        private string id14_SysColumnEncryptionKey;
        private string id15_SysColumnMasterKey;
        private string id221_SysColumnEncryptionKeyValue;
        private string id273_ColumnMasterKeyId;
        private string id522_KeyStoreProviderName;
        private string id523_KeyPath;
        private string id524_ColumnEncryptionKeyValues;
        private string id274_EncryptedValue;

        public object Read137_SchemaContainerData() {
            object result = null;
            Reader.MoveToContent();
            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                if ((object)Reader.LocalName == (object)id1_SchemaContainerData && (object)Reader.NamespaceURI == (object)id2_Item) {
                    result = Read136_SchemaContainerData(true, true);
                } else {
                    throw CreateUnknownNodeException();
                }
            } else {
                UnknownNode(null, ":SchemaContainerData");
            }
            return result;
        }

        private SchemaContainerData Read136_SchemaContainerData(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = ReadNull();
            }
            if (checkType && xsiType != null) {
                if ((object)xsiType.Name != (object)id1_SchemaContainerData || (object)xsiType.Namespace != (object)id2_Item) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            if (isNull) {
                return null;
            }
            SchemaContainerData container = new SchemaContainerData();
            if (container.ObjectEntryList == null) {
                container.ObjectEntryList = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>();
            }
            bool[] paramsRead = new bool[11];
            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(container);
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return container;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            int whileIterations = 0;
            int readerCount = ReaderCount;
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if ((object)Reader.LocalName == (object)id3_ObjectEntryList && (object)Reader.NamespaceURI == (object)id2_Item) {
                        if (!ReadNull()) {
                            if (container.ObjectEntryList == null) {
                                container.ObjectEntryList = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>();
                            }
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> entryList = container.ObjectEntryList;
                            if (Reader.IsEmptyElement) {
                                Reader.Skip();
                            } else {
                                Reader.ReadStartElement();
                                Reader.MoveToContent();
                                int entryIterations = 0;
                                int entryReaderCount = ReaderCount;
                                while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && Reader.NodeType != System.Xml.XmlNodeType.None) {
                                    if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                                        if ((object)Reader.LocalName == (object)id4_SysEntry && (object)Reader.NamespaceURI == (object)id2_Item) {
                                            if (entryList == null) {
                                                Reader.Skip();
                                            } else {
                                                entryList.Add(Read133_SysEntry(true, true));
                                            }
                                        } else {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    } else {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    Reader.MoveToContent();
                                    CheckReaderCount(ref entryIterations, ref entryReaderCount);
                                }
                                ReadEndElement();
                            }
                        }
                    } else if (!paramsRead[1] && (object)Reader.LocalName == (object)id5_Name && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.Name = Reader.ReadElementString();
                        paramsRead[1] = true;
                    } else if (!paramsRead[2] && (object)Reader.LocalName == (object)id6_ServerType && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.ServerType = Read134_DatabaseServerType(Reader.ReadElementString());
                        paramsRead[2] = true;
                    } else if (!paramsRead[3] && (object)Reader.LocalName == (object)id7_ServerVersion && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.ServerVersion = Read135_DatabaseServerVersion(Reader.ReadElementString());
                        paramsRead[3] = true;
                    } else if (!paramsRead[4] && (object)Reader.LocalName == (object)id8_DatabaseCollationName && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.DatabaseCollationName = Reader.ReadElementString();
                        paramsRead[4] = true;
                    } else if (!paramsRead[5] && (object)Reader.LocalName == (object)id9_ServiceBrokerGUID && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.ServiceBrokerGuid = Reader.ReadElementString();
                        paramsRead[5] = true;
                    } else if (!paramsRead[6] && (object)Reader.LocalName == (object)id10_ServerName && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.ServerName = Reader.ReadElementString();
                        paramsRead[6] = true;
                    } else if (!paramsRead[7] && (object)Reader.LocalName == (object)id11_DatabaseName && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.DatabaseName = Reader.ReadElementString();
                        paramsRead[7] = true;
                    } else if (!paramsRead[8] && (object)Reader.LocalName == (object)id12_DefaultSchemaName && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.DefaultSchemaName = Reader.ReadElementString();
                        paramsRead[8] = true;
                    } else if (!paramsRead[9] && (object)Reader.LocalName == (object)id13_OriginalSource && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.OriginalSource = Reader.ReadElementString();
                        paramsRead[9] = true;
                    } else if (!paramsRead[10] && (object)Reader.LocalName == (object)id9_IsAzure && (object)Reader.NamespaceURI == (object)id2_Item) {
                        container.IsAzure = bool.Parse(Reader.ReadElementString());
                        paramsRead[10] = true;
                    } else {
                        UnknownNode(container, ":ObjectEntryList, :Name, :ServerType, :ServerVersion, :DatabaseCollationName, :ServiceBrokerGUID, :ServerName, :DatabaseName, :DefaultSchemaName, :OriginalSource");
                    }
                } else {
                    UnknownNode(container, ":ObjectEntryList, :Name, :ServerType, :ServerVersion, :DatabaseCollationName, :ServiceBrokerGUID, :ServerName, :DatabaseName, :DefaultSchemaName, :OriginalSource");
                }
                Reader.MoveToContent();
                CheckReaderCount(ref whileIterations, ref readerCount);
            }
            ReadEndElement();
            return container;
        }

        private Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion Read135_DatabaseServerVersion(string s) {
            switch (s) {
            case "Unknown":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.Unknown;
            case "SQL_Server_Unknown":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServerUnknown;
            case "SQL_Server_2000":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2000;
            case "SQL_Server_2005":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005;
            case "SQL_Server_2008":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2008;
            case "SQL_Server_2012":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2012;
            case "SQL_Server_2014":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2014;
            case "SQL_Server_2016":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2016;
            case "SQL_Server_2017":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2017;
            default:
                throw CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion));
            }
        }

        private Garvibex.SchemaEngine.Enumerations.DatabaseServerType Read134_DatabaseServerType(string s) {
            switch (s) {
            case "Unknown":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerType.Unknown;
            case "SQL_Server":
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerType.SqlServer;
            default:
                throw CreateUnknownConstantException(s, typeof(Garvibex.SchemaEngine.Enumerations.DatabaseServerType));
            }
        }
    }
}
