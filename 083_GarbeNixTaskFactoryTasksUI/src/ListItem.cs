/*
 * Pairs display text with a value of any type for list controls. ToString returns the text, so a
 * control bound to these items displays it. Text and Value are serialized. Tag and ControlItem are
 * marked NonSerialized and XmlIgnore, so they are dropped when the item is serialized and read
 * back.
 */
using System;
using System.Xml.Serialization;

[Serializable()]
public class ListItem
{
    //Private Fields
    private object m_Value;
    private string m_Text;

    [NonSerialized()]
    private object m_Tag;
    [NonSerialized()]
    private object m_ControlItem;

    //Overriden Methods
    public override string ToString()
    {
        // Returns null if Text was never set, for example after the parameterless constructor.
        return m_Text;
    }

    //Constructor
    public ListItem() { }
    public ListItem(string pText, object pValue) {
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
    /// Unlike Clone, this constructor leaves Tag unset. Both copy references only, so Value and
    /// ControlItem objects are shared with the source.
    /// </summary>
    public ListItem(ListItem li)
    {
        this.Text = li.Text;
        this.Value = li.Value;
        this.ControlItem = li.ControlItem;
    }

    //Properties
    public object Value
    {
        get { return m_Value; }
        set { m_Value = value; }
    }

    [XmlIgnore()]
    public object Tag
    {
        get { return m_Tag; }
        set { m_Tag = value; }
    }

    [XmlIgnore()]
    public object ControlItem
    {
        get { return m_ControlItem; }
        set { m_ControlItem = value; }
    }

    public string Text
    {
        get { return m_Text; }
        set { m_Text = value; }
    }

    public ListItem Clone()
    {
        ListItem returnitem = new ListItem(this.Text, this.Value);
        returnitem.ControlItem = this.ControlItem;
        returnitem.Tag = this.Tag;
        return returnitem;
    }
}
