/*
 * Holds one column definition for the static grid editor, a name and a .NET type, and raises
 * change notifications when either changes. The constructor demands a non-empty name and a type.
 * Afterwards, Name accepts any value while DataType still rejects null.
 */
using System;
using GalaSoft.MvvmLight;
using GarbeNix.UI.Sql.ViewModels;

namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    public class StaticGridDataSourceEditorColumn : AlsavioViewModelBase
    {
        #region Constructor

        public StaticGridDataSourceEditorColumn(string name, Type dataType)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException("name");
            }

            if (dataType == null)
            {
                throw new ArgumentNullException("dataType");
            }

            _name = name;
            _dataType = dataType;
        }

        #endregion

        private const string NamePropertyName = "Name";
        private string _name;

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                if (_name == value)
                {
                    return;
                }

                _name = value;
                RaisePropertyChanged(NamePropertyName);
            }
        }

        private const string DataTypePropertyName = "DataType";
        private Type _dataType;

        public Type DataType
        {
            get
            {
                return _dataType;
            }
            set
            {
                // Rejecting null here as well as in the constructor keeps DataType non-null, so
                // DataTypeName can read it without a check.
                if (value == null)
                {
                    throw new ArgumentException("DataType cannot be set to null");
                }

                if (_dataType == value)
                {
                    return;
                }

                _dataType = value;
                RaisePropertyChanged(DataTypePropertyName);
            }
        }

        /// <summary>
        /// Short type name, e.g. "Int32" for System.Int32.
        /// </summary>
        public string DataTypeName => DataType.Name;
    }
}
