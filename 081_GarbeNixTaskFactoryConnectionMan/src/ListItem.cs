/*
 * Holds a display text and a value for list and lookup controls, plus optional Tag and ControlItem
 * references. ToString returns Text, so controls that display the object directly show its text.
 * Only Value and Text are serialized. Tag and ControlItem are XmlIgnore for XML, and their backing
 * fields are NonSerialized for binary formatting.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    [Serializable]
    public class ListItem
    {

        public override string ToString()
        {
            return this.m_Text;
        }

        /// <summary>
        /// The parameterless constructor allows object initializers and is what XmlSerializer needs
        /// to rebuild an item.
        /// </summary>
        public ListItem()
        {
        }

        public ListItem(string pText, object pValue)
        {
            this.Text = pText;
            this.Value = pValue;
        }

        public ListItem(string pText, object pValue, string pTag)
        {
            this.Text = pText;
            this.Value = pValue;
            this.Tag = pTag;
        }

        public ListItem(string pText, object pValue, object pTag, object pControlItem)
        {
            this.Text = pText;
            this.Value = pValue;
            this.Tag = pTag;
            this.ControlItem = pControlItem;
        }

        /// <summary>
        /// Copies Text, Value and ControlItem; Tag is left null here, whereas Clone copies it too.
        /// </summary>
        public ListItem(ListItem li)
        {
            this.Text = li.Text;
            this.Value = li.Value;
            this.ControlItem = li.ControlItem;
        }

        public object Value
        {
            get
            {
                return this.m_Value;
            }
            set
            {
                this.m_Value = value;
            }
        }

        [XmlIgnore]
        public object Tag
        {
            get
            {
                return this.m_Tag;
            }
            set
            {
                this.m_Tag = value;
            }
        }

        [XmlIgnore]
        public object ControlItem
        {
            get
            {
                return this.m_ControlItem;
            }
            set
            {
                this.m_ControlItem = value;
            }
        }

        public string Text
        {
            get
            {
                return this.m_Text;
            }
            set
            {
                this.m_Text = value;
            }
        }

        /// <summary>
        /// Copies references only, so mutable objects behind Value, Tag and ControlItem stay shared
        /// with the source item.
        /// </summary>
        public ListItem Clone()
        {
            return new ListItem(this.Text, this.Value)
            {
                ControlItem = this.ControlItem,
                Tag = this.Tag
            };
        }

        private object m_Value;
        private string m_Text;
        [NonSerialized]
        private object m_Tag;
        [NonSerialized]
        private object m_ControlItem;
    }
}
