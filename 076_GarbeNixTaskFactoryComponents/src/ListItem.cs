using System.ComponentModel;
using System.Xml.Serialization;

/// <summary>
/// Class to hold item text and value. To be used for drop down types
/// </summary>
[System.Serializable()]
public class ListItem : INotifyPropertyChanged
{
    //private members
    private object _value;
    private string _text;
    
    /// <summary>
    /// Tag and ControlItem are marked NonSerialized and their properties carry XmlIgnore, so only
    /// Text and Value survive binary or XML serialization.
    /// </summary>
    [System.NonSerialized()]
    private object _tag;
    
    [System.NonSerialized()]
    private object _controlItem;

    //This overrides the ToString method
    public override string ToString()
    {
        // Drop-down controls show an item through ToString. An item built with the default
        // constructor shows a null text.
        return _text;
    }

    #region Constructors
    //Default Constructor
    public ListItem()
    {}

    public ListItem(string pText, object pValue)
    {
        // Constructors set the fields directly, so no PropertyChanged is raised during
        // construction.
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

    /// <summary>
    /// Copy Constructor
    /// </summary>
    /// <param name="li"></param>
    public ListItem(ListItem li)
    {
        this._text = li.Text;
        this._value = li.Value;              
        this._controlItem = li.ControlItem;  
    }
    #endregion

    #region Properties

    #region Value Items
    public object Value
    {
        get
        {
            return _value;
        }
        set
        {
            _value = value;
            // Only Value and Text raise PropertyChanged. Changing Tag or ControlItem does not
            // refresh bound views.
            OnPropertyChanged("Value");
        }
    }

    [XmlIgnoreAttribute()]
    public object Tag
    {
        get
        {
            return _tag;
        }
        set
        {
            _tag = value;
        }
    }

    [XmlIgnoreAttribute()]
    public object ControlItem
    {
        get
        {
            return _controlItem;
        }
        set
        {
            _controlItem = value;
        }
    }
    #endregion

    #region UI Items
    public string Text
    {
        get
        {
            return _text;
        }
        set
        {
            _text = value; 
            OnPropertyChanged("Text");
        }
    }
    #endregion

    #endregion

    #region Methods
    public ListItem Clone()
    {
        // This is a shallow copy: the new item shares the same Value, Tag and ControlItem
        // references, and it carries no event subscribers.
        return new ListItem(this.Text, this.Value) { ControlItem = this.ControlItem, Tag = this.Tag };
    }

    #region Events

    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Allows us to set a callback in our view models that when value of a property is set we can notify the view to respond
    /// </summary>
    /// <param name="propertyName"></param>
    protected virtual void OnPropertyChanged(string propertyName = null)
    {
        if (PropertyChanged != null)
        {
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }

    #endregion

    #endregion //End Methods

}
