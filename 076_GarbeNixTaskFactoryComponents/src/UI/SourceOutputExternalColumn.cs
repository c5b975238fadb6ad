/*
 * Holds one bindable row that pairs a column in an external file with an output column and says
 * whether it is included in output. Each setter raises PropertyChanged with its property name,
 * even when the new value equals the old one, so bound views refresh. DisplayName supplies
 * readable headers, while Browsable(false) hides the two integer identifiers from property grids
 * and generated columns, and they still bind in code.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.UI
{
    public class SourceOutputExternalColumn : System.ComponentModel.INotifyPropertyChanged
    {
        #region Private Members

        private string _externalColumnName;
        /// <summary>
        /// Carries identifiers rather than display text, so it is hidden from browsing.
        /// </summary>
        private int _externalColumnId;
        private int _outputColumnLineageId;
        private string _outputColumnName;
        private bool _includeInOutput;

        #endregion // End Private Members

        #region Public Properties
        [DisplayName("Column Name In File")]
        public string ExternalColumnName
        {
            get { return _externalColumnName; }
            set
            {
                _externalColumnName = value;
                OnPropertyChanged("ExternalColumnName");
            }
        }

        [Browsable(false)]
        public int ExternalColumnId
        {
            get { return _externalColumnId; }
            set
            {
                _externalColumnId = value;
                OnPropertyChanged("ExternalColumnId");
            }
        }

        [DisplayName("Include In Output")]
        public bool IncludeInOutput
        {
            get { return _includeInOutput; }
            set
            {
                _includeInOutput = value;
                OnPropertyChanged("IncludeInOutput");
            }
        }

        [Browsable(false)]
        public int OutputColumnLineageId
        {
            get { return _outputColumnLineageId; }
            set
            {
                _outputColumnLineageId = value;
                OnPropertyChanged("OutputColumnLineageId");
            }
        }

        [DisplayName("Output Column Name")]
        public string OutputColumnName
        {
            get { return _outputColumnName; }
            set
            {
                _outputColumnName = value;
                OnPropertyChanged("OutputColumnName");
            }
        }
        #endregion // End Public Properties

        #region Events

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the delegate to a local first means a handler removed after the null check
            // cannot leave a null delegate to be invoked.
            PropertyChangedEventHandler handler = PropertyChanged;

            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion // End Events


    }

}
