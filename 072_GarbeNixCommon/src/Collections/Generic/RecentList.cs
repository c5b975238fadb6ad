/*
 * Keeps a most-recently-used list with the newest entry at index 0, capped at ListSize (20 by
 * default), and saves or loads it as XML. Each constructor sets a pair of conversion delegates:
 * one takes them directly, the other builds them from an XmlSerializer. AddToList moves an entry
 * to the front and trims the oldest entries. SaveContentTo and LoadContentFrom place one element
 * per item under a "RecentItems" root.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Collections.Generic
{
  public class RecentList<T> : IEnumerable<T>, IPersistableCollection
  {
    private readonly Func<T, XElement> _toXElement;
    private readonly Func<XElement, T> _fromXElement;

    public RecentList(Func<T, XElement> toXElement, Func<XElement, T> fromXElement)
    {
      if (toXElement == null)
      {
        throw new ArgumentNullException("toXElement");
      }
      if (fromXElement == null)
      {
        throw new ArgumentNullException("fromXElement");
      }

      _toXElement = toXElement;
      _fromXElement = fromXElement;

      ListSize = 20;
    }

    public RecentList(XmlSerializer serializer)
    {
      if (serializer == null)
      {
        throw new ArgumentNullException("serializer");
      }

      // Root is read only after the writer has been disposed, so the serialized element is
      // complete.
      _toXElement = item =>
              {
                var doc = new XDocument();
                using (var writer = doc.CreateWriter())
                {
                  serializer.Serialize(writer, item);
                }

                return doc.Root;
              };
      _fromXElement = (xElement) =>
                          {
                            using (var reader = xElement.CreateReader())
                            {
                              return (T)serializer.Deserialize(reader);
                            }
                          };



      ListSize = 20;
    }

    #region IEnumerable<T> Members

    public IEnumerator<T> GetEnumerator()
    {
      return _items.GetEnumerator();
    }

    #endregion

    #region IEnumerable Members

    IEnumerator IEnumerable.GetEnumerator()
    {
      return _items.GetEnumerator();
    }

    #endregion

    public T this[int index]
    {
      get
      {
        return _items[index];
      }
    }

    public int ListSize
    {
      get;
      set;
    }

    public void AddToList(T listEntry)
    {
      // Removing the first equal entry means that adding an existing item moves it to the front
      // instead of duplicating it. For example, with ListSize 3, adding B to [A,B,C] gives
      // [B,A,C], and then adding D gives [D,B,A,C], which is trimmed to [D,B,A].
      _items.Remove(listEntry);
      _items.Insert(0, listEntry);
      // The Count > 0 test ends the loop on an empty list when ListSize is negative; a ListSize of
      // 0 leaves the list empty even right after an add.
      while (_items.Count > ListSize && _items.Count > 0)
      {
        _items.RemoveAt(_items.Count - 1);
      }
    }

    public void Remove(T listEntry)
    {
      _items.Remove(listEntry);
    }

    public void SaveContentTo(Stream stream)
    {
      // Items are written in list order, newest first, so loading them back keeps that order.
      var root = new XElement("RecentItems");
      var writer = new XDocument(root);
      _items.Each(t => root.Add(_toXElement(t)));
      using (var xmlWriter = XmlWriter.Create(stream))
      {
        writer.Save(xmlWriter);
      }
    }

    public void LoadContentFrom(Stream stream)
    {
      // The list is cleared before parsing, so it stays empty if reading throws. Loaded items are
      // neither trimmed to ListSize nor deduplicated.
      _items.Clear();
      using (var reader = XmlReader.Create(stream))
      {
        var documentElement = XDocument.Load(reader);
        if (documentElement.Root != null)
        {
          documentElement.Root.Elements().Each(item => _items.Add(_fromXElement(item)));
        }
      }
    }

    public void Clear()
    {
      _items.Clear();
    }

    private readonly List<T> _items = new List<T>();
  }
}
