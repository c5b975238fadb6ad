/*
 * Base class for objects that notify bindings of property changes. Derived classes call
 * RaisePropertyChanged from their setters with the property's name, and the event is raised with
 * this object as the sender.
 */
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class NotifyPropertyChangedObject</summary>
    public abstract class NotifyPropertyChangedObject : INotifyPropertyChanged
    {
        /// <summary>Raises the property changed.</summary>
        /// <param name="propertyName">Name of the property.</param>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Event raising method.")]
        protected void RaisePropertyChanged(string propertyName)
        {
            // The name is passed on as given; it is not checked against the type's properties.
            PropertyChanged.Raise(this, propertyName);
        }

        /// <summary>PropertyChanged event</summary>
        [SuppressMessage("Microsoft.Design", "CA1003:UseGenericEventHandlerInstances", Justification = "Backwards compatibility")]
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
