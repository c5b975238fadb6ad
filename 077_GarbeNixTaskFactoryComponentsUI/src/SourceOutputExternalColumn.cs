/*
 * Describes one column mapping row. A source column, labelled as the column name in the file and
 * carrying a numeric id, is matched to an output column identified by lineage id and name, with a
 * flag for whether it is included in output. Each setter stores the value and then raises
 * PropertyChanged with that property's name, even when the value is unchanged, so bound views
 * refresh.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.UI
{
    public class SourceOutputExternalColumn : INotifyPropertyChanged
    {
        private string _externalColumnName;
        private int _externalColumnId;
        private int _outputColumnLineageId;
        private string _outputColumnName;
        private bool _includeInOutput;

        [DisplayName("Column Name In File")]
        public string ExternalColumnName
        {
            get { return _externalColumnName; }
            set { _externalColumnName = value; OnPropertyChanged("ExternalColumnName"); }
        }


        [Browsable(false)]
        public int ExternalColumnId
        {
            get { return _externalColumnId; }
            set { _externalColumnId = value; OnPropertyChanged("ExternalColumnId"); }
        }

        [DisplayName("Include In Output")]
        public bool IncludeInOutput
        {
            get { return _includeInOutput; }
            set { _includeInOutput = value; OnPropertyChanged("IncludeInOutput"); }
        }


        [Browsable(false)]
        public int OutputColumnLineageId
        {
            get { return _outputColumnLineageId; }
            set { _outputColumnLineageId = value; OnPropertyChanged("OutputColumnLineageId"); }
        }

        [DisplayName("Output Column Name")]
        public string OutputColumnName
        {
            get { return _outputColumnName; }
            set { _outputColumnName = value; OnPropertyChanged("OutputColumnName"); }
        }


        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the delegate first means that a handler removed after the null check cannot
            // leave a null to be invoked.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
