/*
 * Pairs a display text with an arbitrary value for list-style controls, showing the text through
 * ToString and raising PropertyChanged when Text or Value is assigned. Tag and ControlItem are
 * runtime-only references: they are left out of both binary and XML serialization and raise no
 * change notification.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

[Serializable]
public class ListItem : INotifyPropertyChanged
{
    private object _value;
    private string _text;

    [NonSerialized]
    private object _tag;

    [NonSerialized] 
    private object _controlItem;

    /// <summary>
    /// Returns the text, so a control that displays items through ToString shows Text, and an item
    /// with no text yields null.
    /// </summary>
    public override string ToString()
    {
        return _text;
    }

    public ListItem()
    {
    }

    public ListItem(string pText, object pValue)
    {
        _text = pText;
        _value = pValue;
    }

    public ListItem(string pText, object pValue, string pTag)
    {
        _text = pText;
        _value = pValue;
        _tag = pTag;
    }

    public ListItem(string pText, object pValue, object pTag, object pControlItem)
    {
        _text = pText;
        _value = pValue;
        _tag = pTag;
        _controlItem = pControlItem;
    }
    
    public ListItem(ListItem li)
    {
        _text = li.Text;
        _value = li.Value;
        _controlItem = li.ControlItem;
    }


    public object Value
    {
        get { return _value; }
        set { _value = value; OnPropertyChanged("Value");}
    }

    [XmlIgnore]
    public object Tag
    {
        get { return _tag; }
        set { _tag = value; }
    }

    [XmlIgnore]
    public object ControlItem
    {
        get { return _controlItem; }
        set { _controlItem = value; }
    }

    public string Text
    {
        get { return _text; }
        set { _text = value; OnPropertyChanged("Text");}
    }

    public ListItem Clone()
    {
        // The copy is shallow: the new item shares the same Value, Tag and ControlItem objects,
        // and it starts with no PropertyChanged subscribers.
        return new ListItem(Text, Value) { ControlItem = ControlItem, Tag = Tag };
    }

    public event PropertyChangedEventHandler PropertyChanged;
    protected virtual void OnPropertyChanged(string propertyName=null)
    {
        if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
    }
}
