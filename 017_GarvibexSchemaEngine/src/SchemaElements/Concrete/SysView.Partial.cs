/*
 * Adds the hand-written part of the view element. It looks up the view's columns, indexes,
 * triggers and full-text index through the shared Container, and reports whether the view accepts
 * inserts, updates or deletes. Those three answers need both the stored has-instead-of-trigger
 * flag and a list of DML events handled by the view's INSTEAD OF triggers, which is built from the
 * container on first use. GetResolvedObject wraps this view in a SysViewSynonym.
 */
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    // ReSharper disable InconsistentNaming

    public partial class SysView
    {
        /// <summary>
        /// A view can always be selected from.
        /// </summary>
        [XmlIgnore]
        public bool IsSelectable
        {
            get { return true; }
        }

        [XmlIgnore]
        public IEnumerable<SysColumn> Columns
        {
            get
            {
                // Columns are looked up by passing the whole object, while indexes, triggers and
                // the full-text index below are looked up by _objectID.
                return Container.GetColumnsForObject(this);
            }
        }

        [XmlIgnore]
        public IEnumerable<SysIndexObject> Indexes
        {
            get
            {
                return Container.GetIndexesForObject(_objectID);
            }
        }

        [XmlIgnore]
        public IEnumerable<SysEntry> Triggers
        {
            get
            {
                return Container.GetTriggersForObject(_objectID);
            }
        }

        [XmlIgnore]
        public SysFullTextIndex FullTextIndex
        {
            get
            {
                return Container.GetFullTextIndexForObject(_objectID);
            }
        }

        [XmlIgnore]
        public override bool RequiresAnsiNullQuotedIdentifierSettings
        {
            get
            {
                return true;
            }
        }

        [Localizable(false)]
        [XmlIgnore]
        public override string CreateClause
        {
            get
            {
                return "VIEW";
            }
        }

        /// <summary>
        /// The event list is seeded only while the cached field is null; once built it is reused by
        /// every later call.
        /// </summary>
        private bool HasInsteadOfTriggerForDmlTriggerEvent(DmlTriggerEvent @event)
        {
            if (_insteadOfEvents == null)
            {
                SeedInsteadOfEventsList();
            }

            return _insteadOfEvents != null && _insteadOfEvents.Any(dte => dte == @event);
        }

        private void SeedInsteadOfEventsList()
        {
            var objectTriggers = Container.GetTriggersForObject(_objectID);
            // Room for insert, update and delete; an event handled by several triggers is added
            // once per trigger, which the Any check tolerates.
            _insteadOfEvents = new List<DmlTriggerEvent>(3);

            foreach (var objectTrigger in objectTriggers)
            {
                // T-SQL DML triggers and assembly DML triggers expose their events through
                // different collections, so each type is tried in turn; any other trigger type
                // adds nothing.
                var objectTriggerAsDmlTrigger = objectTrigger as SysDmlTrigger;

                if (objectTriggerAsDmlTrigger != null)
                {
                    if (objectTriggerAsDmlTrigger.IsInsteadOfTrigger)
                    {
                        foreach (var dmlTriggerEvent in objectTriggerAsDmlTrigger.DMLTriggerEvents)
                        {
                            _insteadOfEvents.Add(dmlTriggerEvent.EventType);
                        }
                    }
                }
                else
                {
                    var objectTriggerAsAssemblyDmlTrigger = objectTrigger as SysAssemblyDmlTrigger;

                    if (objectTriggerAsAssemblyDmlTrigger != null && objectTriggerAsAssemblyDmlTrigger.IsInsteadOfTrigger)
                    {
                        foreach (var dmlTriggerEvent in objectTriggerAsAssemblyDmlTrigger.AssemblyDMLTriggerEvents)
                        {
                            _insteadOfEvents.Add(dmlTriggerEvent.EventType);
                        }
                    }
                }
            }
        }

        [XmlIgnore]
        public bool IsInsertable
        {
            get
            {
                // When the stored flag is false the trigger list is never built. Example: with the
                // flag set and one INSTEAD OF trigger for Insert and Update, IsInsertable and
                // IsUpdatable are true and IsDeletable is false.
                return _hasInsteadOfTrigger && HasInsteadOfTriggerForDmlTriggerEvent(DmlTriggerEvent.Insert);
            }
        }

        [XmlIgnore]
        public bool IsUpdatable
        {
            get
            {
                return _hasInsteadOfTrigger && HasInsteadOfTriggerForDmlTriggerEvent(DmlTriggerEvent.Update);
            }
        }

        [XmlIgnore]
        public bool IsDeletable
        {
            get
            {
                return _hasInsteadOfTrigger && HasInsteadOfTriggerForDmlTriggerEvent(DmlTriggerEvent.Delete);
            }
        }

        public IResolvedObject GetResolvedObject(IResolvableObject resolvableObject)
        {
            // The wrapper copies this view's values but takes its name, schema and owner from
            // resolvableObject.
            return new SysViewSynonym(resolvableObject, this);
        }
    }
}
