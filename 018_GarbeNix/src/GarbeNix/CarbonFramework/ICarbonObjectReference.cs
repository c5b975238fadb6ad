/*
 * Describes a link held by a parent object to another object, identified by key, type and path,
 * and comparable for equality with other references.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.CarbonFramework
{
	[Localizable(false)]
    public interface ICarbonObjectReference : IEquatable<ICarbonObjectReference>
    {
        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Parent reference needs to be settable to avoid internal casting on each add.")]
        ICarbonObject Parent { get; set; }

        string Path { get; }

        ICarbonObject Reference { get; }

        string ReferenceKey { get; }

        string ReferenceType { get; }
    }
}
