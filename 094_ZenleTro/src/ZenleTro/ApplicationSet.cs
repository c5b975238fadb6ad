/*
 * Describes the "ApplicationSet" configuration section that Program reads. It holds a collection
 * of application elements, each with a required productcode and name, and the collection uses the
 * product code as each element's key.
 */
using System;
using System.Configuration;

namespace ZenleTro
{
    public sealed class ApplicationSet : ConfigurationSection
    {
        /// <summary>
        /// AddItemName makes each child element use the tag "application" instead of the default
        /// "add".
        /// </summary>
        [ConfigurationProperty("Applications")]
        [ConfigurationCollection(typeof(ApplicationCollection),
        AddItemName = "application")]
        public ApplicationCollection Applications
        {

            get
            {

                return (ApplicationCollection)this["Applications"];

            }
        }
    }
}

public sealed class ApplicationCollection : ConfigurationElementCollection
{
    // Create the element.
    protected override ConfigurationElement CreateNewElement()
    {

        return new ApplicationElement();

    }
    // Get the element key.
    protected override Object
    GetElementKey(ConfigurationElement element)
    {

        // The product code is the element key, so the collection tells elements apart by code, not
        // by name.
        return ((ApplicationElement)element).ProductCode;

    }
}

public sealed class ApplicationElement : ConfigurationElement
{

    [ConfigurationProperty("productcode", IsRequired = true)]

    public string ProductCode
    {
        get
        { return (string)this["productcode"]; }
        set
        { this["productcode"] = value; }
    }

    [ConfigurationProperty("name", IsRequired = true)]

    public string Name
    {
        get
        { return (string)this["name"]; }
        set
        { this["name"] = value; }
    }
}
