namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Xml.Serialization;
    using GarbeNix.Common.Sql;
    using Garvibex.SchemaEngine.Comparison;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Generation;

    /// <summary>
    /// Container class for SysFullTextStopList
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysFullTextStopList : SysEntry
    {
        /// <summary>
        /// Indicates whether this object supports alter script generation
        /// </summary>
        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter
        {
            get
            {
                return AlterGenerationSupport.Supported;
            }
        }

        private int _stoplistID;

        /// <summary>
        /// StoplistID (type int)
        /// </summary>
        public int StoplistID
        {
            get
            {
                return this._stoplistID;
            }

            set
            {
                 this._stoplistID = value;
            }

        }

        private string _name = String.Empty;

        /// <summary>
        /// Name (type sysname)
        /// </summary>
        public string Name
        {
            get
            {
                return this._name;
            }

            set
            {
                 this._name = value;
            }

        }

        private int _principalID;

        /// <summary>
        /// PrincipalID (type int)
        /// </summary>
        public int PrincipalID
        {
            get
            {
                return this._principalID;
            }

            set
            {
                 this._principalID = value;
            }

        }


        private List<SysFullTextStopWord> _fullTextStopWords = new List<SysFullTextStopWord>();

        /// <summary>
        /// Collection of FullTextStopWords records related to this record
        /// </summary>
        public List<SysFullTextStopWord> FullTextStopWords
        {
            get
            {
                return this._fullTextStopWords;
            }
            set
            {
                _fullTextStopWords = value;
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public SysFullTextStopList()
        {
        }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="SourceObject">Copy source</param>
        public SysFullTextStopList(SysFullTextStopList SourceObject)
        {
            this.Container = SourceObject.Container;
            
            this._stoplistID = SourceObject.StoplistID;
            this._name = SourceObject.Name;
            this._principalID = SourceObject.PrincipalID;
            
            for (int t = 0; t < SourceObject.FullTextStopWords.Count; t++)
            {
                _fullTextStopWords.Add(new SysFullTextStopWord(SourceObject.FullTextStopWords[t]));
            }
            
        }

        private SysFullTextStopList(System.Data.IDataReader DataReader)
        {
            this.FromDataReader(DataReader);
        }

        /// <summary>
        /// Implements the FromDataReader function.
        /// </summary>
        /// <param name="dataReader"></param>
        /// <returns>false if the reader fails</returns>
        public override bool FromDataReader(System.Data.IDataReader dataReader)
        {
        
            if (!dataReader.IsDBNull(0))
            {
            
                this._stoplistID = dataReader.GetInt32(0);
            }
            
            if (!dataReader.IsDBNull(1))
            {
            
                this._name = dataReader.GetString(1);
            }
            
            if (!dataReader.IsDBNull(2))
            {
            
                this._principalID = dataReader.GetInt32(2);
            }
            
            SysFullTextStopWord tempSysFullTextStopWord = new SysFullTextStopWord();
            tempSysFullTextStopWord.FromDataReader(dataReader);
            if (tempSysFullTextStopWord.IsValid)
            {
                this._fullTextStopWords.Add(tempSysFullTextStopWord);
            }

            int _pkValueHolder0x1 = dataReader.GetInt32(0);
            while (dataReader.Read())
            {
                // ignore the rest of the results
                if (dataReader.GetInt32(0) != _pkValueHolder0x1) return false;
                tempSysFullTextStopWord = new SysFullTextStopWord();
                tempSysFullTextStopWord.FromDataReader(dataReader);
                if (tempSysFullTextStopWord.IsValid)
                {
                    this._fullTextStopWords.Add(tempSysFullTextStopWord);
                }

            }
            
            return true;
            
        }

        /// <summary>
        /// This function performs the actual comparison.  Schema scoped comparisons will suppress the SchemaPrincipalId property
        /// </summary>
        /// <param name="entry">The SysEntry to compare against</param>
        /// <param name="options">An instance of Configuration.ComparisonOptions</param>
        /// <param name="additionalDifferences">Any additional differences to report on to indicate the difference between the two objects</param>
        /// <param name="differenceFields">A list of difference fields that caused the inequality</param>
        /// <returns>Whether the two are equal</returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            
            // First, if the other object isn't our type, then we're clearly not equal.
            if (!(entry is SysFullTextStopList))
            {
                differenceFields = null;
                return false;
            }

            // QI the other entry into a variable of our own type.
            var sameType = entry as SysFullTextStopList;
            
            // make a list of our terms
            List<SchemaDifferenceField> sourceTerms = null;
            Boolean termsAreEqual = true;

            // Now we have to see if each member (other than ID) is the same. We'll go ahead and create our list of terms too.

            if (!options.IgnoreObjectPrincipals)
            {
                string thisPrincipalContainedName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string thatPrincipalContainedName = sameType.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, sameType._principalID);
                
                if (!ComparisonHelper.CompareString(thisPrincipalContainedName, thatPrincipalContainedName, options.UseCaseSensitiveMatching))
                {
                    
                    if (sourceTerms == null)
                    {
                        sourceTerms = new List<SchemaDifferenceField>();
                    }

                    sourceTerms.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalContainedName, thatPrincipalContainedName, FieldDifferenceType.MainEntry));
                    termsAreEqual = false;
                }

            }
            
            if (this._fullTextStopWords.Count != sameType._fullTextStopWords.Count)
            {
                
                if (sourceTerms == null)
                {
                    sourceTerms = new List<SchemaDifferenceField>();
                }

                sourceTerms.Add(new SchemaDifferenceField(" Count", " Count", this._fullTextStopWords.Count.ToString(), sameType._fullTextStopWords.Count.ToString(), FieldDifferenceType.SubEntryCount));
                termsAreEqual = false;
                
            }
            else
            {
                this._fullTextStopWords.Sort();
                sameType._fullTextStopWords.Sort();
                
                for (int i = 0; i < this._fullTextStopWords.Count; i++)
                {
                    
                    var mySubEntryHolder_0x1 = this._fullTextStopWords[i];
                    var thaSubEntryHolder_0x1 = sameType._fullTextStopWords[i];
                    
                    if (!ComparisonHelper.CompareString(mySubEntryHolder_0x1.Stopword, thaSubEntryHolder_0x1.Stopword, options.UseCaseSensitiveMatching))
                    {
                        if (sourceTerms == null)
                        {
                            sourceTerms = new List<SchemaDifferenceField>();
                        }

                        sourceTerms.Add(new SchemaDifferenceField("Stopword (SubObject " + i.ToString() + ")", "stopword (SubObject " + i.ToString() + ")", mySubEntryHolder_0x1.Stopword, thaSubEntryHolder_0x1.Stopword, FieldDifferenceType.SubEntry));
                        termsAreEqual = false;
                    }
                    
                    if (mySubEntryHolder_0x1.LanguageID != thaSubEntryHolder_0x1.LanguageID)
                    {
                        if (sourceTerms == null)
                        {
                            sourceTerms = new List<SchemaDifferenceField>();
                        }

                        sourceTerms.Add(new SchemaDifferenceField("LanguageID (SubObject " + i.ToString() + ")", "language_id (SubObject " + i.ToString() + ")", mySubEntryHolder_0x1.LanguageID.ToString(), thaSubEntryHolder_0x1.LanguageID.ToString(), FieldDifferenceType.SubEntry));
                        termsAreEqual = false;
                    }
                    
                }
            }
            
            
            differenceFields = sourceTerms;

            return termsAreEqual;
        }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                var referencedObjects = new List<SysEntry>();

                SysEntry tempEntry;

                tempEntry = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);

                if (tempEntry != null) { referencedObjects.Add(tempEntry); }

                return referencedObjects;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
            }
        }

        /// <summary>
        /// Returns the primary id for this schema object
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _stoplistID;
            }
        }

        /// <summary>
        /// Returns the secondary id for this schema object
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectMinorId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Returns the object name for this schema object
        /// </summary>
        [XmlIgnore]
        public override String ObjectName
        {
            get
            {
                return _name;
            }
        }

        /// <summary>
        /// Returns the parent id in this object's hierarchy
        /// </summary>
        [XmlIgnore]
        public override Int32 ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Returns the schema id in this object's hierarchy
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnore]
        public override Int32 ObjectPrincipalId
        {
            get
            {
                return this._principalID;
            }
        }

        /// <summary>
        /// Returns the object class of this instance
        /// </summary>
        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.FullTextStopList;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.FullTextStopList;
            }
        }

        /// <summary>
        /// Returns the minimum compatibility level under 2005 that this element supports.  The priority order for script generation is:
        ///   MinimumCompatibilityLevel
        ///   -> MaximumCompatibilityLevel (if less than current)
        ///   -> Current Compatibility level.
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2008;
            }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return false; // Non-transactable
        }

        /// <summary>
        /// Returns the position relative to transaction of a non-transactable item
        /// </summary>
        /// <param name="generationType">The generation type to get the information for</param>
        /// <returns>The position relative to transaction for this non-transactable item or transactable.</returns>
        public override NonTransactableItemPosition NonTransactablePosition(ScriptGenerationType generationType)
        {
            // This flexibility is needed since some non-transactable items may need to be dropped
            // and create inside transaction or dropped inside the transaction and not recreated
            if (generationType == ScriptGenerationType.Drop || generationType == ScriptGenerationType.DropPostCreate)
            {
                return NonTransactableItemPosition.Before;
            }
            else
            {
                return NonTransactableItemPosition.After;
            }
        }

        /// <summary>
        /// Determines whether this object requires dependency checking when compared against another (does not recurse)
        /// </summary>
        [XmlIgnore]
        public override Boolean RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the representative singular noun for this object type
        /// </summary>
        [XmlIgnore]
        public override String RepresentativeNoun
        {
            get
            {
                return "Full Text Stop List";
            }
        }

        /// <summary>
        /// Gets the representative plural noun for this object type
        /// </summary>
        [XmlIgnore]
        public override String RepresentativePlural
        {
            get
            {
                return "Full Text Stop Lists";
            }
        }

        /// <summary>
        /// Gets the representative icon for this object type
        /// </summary>
        [XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get
            {
                return Properties.Resources.SysFullTextStopList;
            }
        }

        /// <summary>
        /// Determines whether this object can be directly compared against another
        /// </summary>
        [XmlIgnore]
        public override Boolean IsComparable
        {
            get
            {
                // The object can be directly compared against another
                return true;
            }
        }

        [XmlIgnore]
        public override Boolean HasOwner
        {
            get
            {
                // objects that are owned will be listed according to the owner
                return true;
            }
        }

        [XmlIgnore]
        override public Boolean IsSchemaScoped
        {
            get
            {
                // most objects are not schema-scoped
                return false;
            }
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder sb = new StringBuilder(256);

            //Initilize warnings as empty since there is no need to use it as of now
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);

            List<String> generationResults = new List<string>();
            switch (generationType)
            {
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sb.Append("CREATE FULLTEXT STOPLIST ");
                    sb.Append(_name.DelimitSqlIdentifier());
                    sb.Append(";");
                    generationResults.Add(sb.ToString());

                    // generation of the full text stop words requires an alter for each word (the create doesn't take the
                    // list of words.  This is a very uncommon use scenario anyways so a script per stop word is fine here
                    foreach (SysFullTextStopWord ttr in _fullTextStopWords)
                    {
                        sb.Length = 0;  // reset the buffer

                        sb.Append("ALTER FULLTEXT STOPLIST ");
                        sb.AppendLine(_name.DelimitSqlIdentifier());
                        sb.Append("ADD N'");
                        sb.Append(ttr.Stopword == null ? null : ttr.Stopword.EscapeSqlQuotes());
                        sb.Append("' LANGUAGE ");
                        sb.Append(ttr.LanguageID.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        sb.Append(";");

                        generationResults.Add(sb.ToString());
                    }
                    break;

                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    sb.Append("DROP FULLTEXT STOPLIST ");
                    sb.Append(_name.DelimitSqlIdentifier());
                    sb.Append(";");

                    generationResults.Add(sb.ToString());
                    break;

                case ScriptGenerationType.Alter:

                    sb.Append("ALTER FULLTEXT STOPLIST ");
                    sb.AppendLine(_name.DelimitSqlIdentifier());
                    sb.Append("DROP ALL;");
                    generationResults.Add(sb.ToString());

                    foreach (SysFullTextStopWord ttr in _fullTextStopWords)
                    {
                        sb.Length = 0;  // reset the buffer

                        sb.Append("ALTER FULLTEXT STOPLIST ");
                        sb.AppendLine(_name.DelimitSqlIdentifier());
                        sb.Append("ADD N'");
                        sb.Append(ttr.Stopword == null ? null : ttr.Stopword.EscapeSqlQuotes());
                        sb.Append("' LANGUAGE ");
                        sb.Append(ttr.LanguageID.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        generationResults.Add(sb.ToString());
                    }

                    sb.Append(";");
                    break;

            }
            
            return new ScriptStorage(generationResults, warnings, this, serverVersion, generationType);

        }

        /// <summary>
        /// Returns the SQL necessary to determine if the parent entity for the current entity exists
        /// (e.g. the user of a role)
        /// </summary>
        /// <returns>SQL query for the parent</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder sb = new StringBuilder(128);

            sb.Append("SELECT * FROM [sys].[fulltext_stoplists] ");
            sb.Append("WHERE ");
            sb.Append("[name] = '");
            sb.Append(_name.EscapeSqlQuotes());
            sb.Append("'");

            return sb.ToString();
        }

        /// <summary>
        /// Gets the compatibility level for this object
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2008;
            }
        }

    }
}
