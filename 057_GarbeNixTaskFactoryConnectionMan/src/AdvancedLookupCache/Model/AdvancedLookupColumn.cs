/*
 * Describes one column of an advanced lookup cache: its name, position, data type with length,
 * precision, scale and code page, and whether it is used as input, output or both. Only Name
 * raises PropertyChanged, so bound views see renames but not changes to the other settings. Each
 * new instance gets a fresh Guid, and Clone copies that ID, so a copy can still be matched to the
 * column it came from.
 */
using System;
using System.ComponentModel;
using ZENMEFEN.TaskFactory.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Annotations;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model
{
    public class AdvancedLookupColumn : IErrorText, ICloneable, INotifyPropertyChanged
    {
        private string _name;
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
                OnPropertyChanged("Name");
            }
        }
        public int IndexPosition { get; set; }
        public DataTypeEnum DataType { get; set; }
        public int Length { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public int CodePage { get; set; }
        public bool UseAsOutput { get; set; }
        public bool UseAsInput { get; set; }
        public Guid ID { get; set; }

        public AdvancedLookupColumn()
        {
            // A new Guid per instance gives each column an identity that does not depend on its
            // name or position.
            ID = Guid.NewGuid();
        }

        public string ErrorText { get; set; }

        /// <summary>
        /// Copies every setting, ID included, but not ErrorText, so the copy starts with no error
        /// text.
        /// </summary>
        public object Clone()
        {
            return new AdvancedLookupColumn
            {
                CodePage = this.CodePage,
                DataType = this.DataType,
                ID = this.ID,
                IndexPosition = this.IndexPosition,
                Length = this.Length,
                Name = this.Name,
                Precision = this.Precision,
                Scale = this.Scale,
                UseAsInput = this.UseAsInput,
                UseAsOutput = this.UseAsOutput
            };
        }

        public event PropertyChangedEventHandler PropertyChanged;
        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the event to a local first means a handler removed between the null check
            // and the call cannot cause a null reference.
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
