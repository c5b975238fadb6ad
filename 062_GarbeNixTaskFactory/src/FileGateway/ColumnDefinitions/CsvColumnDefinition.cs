/*
 * Adds an Index to the base column definition and raises PropertyChanged with "Index" on every
 * assignment, as Name and Type do.
 */
namespace GarbeNix.TaskFactory.FileGateway.ColumnDefinitions
{
    public class CsvColumnDefinition : ColumnDefinition
    {
        public CsvColumnDefinition()
        {

        }

        private int _index;
        public int Index
        {
            get { return _index; }
            set
            {
                _index = value;
                OnPropertyChanged("Index");
            }
        }

    }
}
