/*
 * Picks the editor template for a data filter's property definition from the first rule with a
 * matching PropertyName, and falls back to the base selector's choice when no rule matches or no
 * rules exist.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.Data.DataFilter;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Views
{
    public class EditorTemplateSelector : DataTemplateSelector
    {
        private List<EditorTemplateRule> _editorTemplateRules;

        public List<EditorTemplateRule> EditorTemplateRules
        {
            // Created on first access, so the getter never returns null.
            get { return _editorTemplateRules ?? (_editorTemplateRules = new List<EditorTemplateRule>()); }
        }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // A null item yields no template; an item of another type makes this cast throw
            // InvalidCastException.
            if ((ItemPropertyDefinition)item == null)
            {
                return null;
            }

            if (EditorTemplateRules.Count == 0)
            {
                return base.SelectTemplate(item, container);
            }

            // The first rule for the item's property name gives the template; with none, the base
            // selection applies.
            EditorTemplateRule rule = EditorTemplateRules.FirstOrDefault(r => r.PropertyName == ((ItemPropertyDefinition)item).PropertyName);
            return rule != null ? rule.DataTemplate : base.SelectTemplate(item, container);
        }
    }
}
