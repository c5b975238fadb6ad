/*
 * Holds one editable output column for a data-flow component's UI, with its type, size and
 * code-page settings. Setting DataType first stores the new type, then makes Length, Scale,
 * Precision and CodePage fit it, and then raises a change notice. Each of the four size properties
 * raises its own notice through the inherited OnPropertyChanged, so a type change can raise
 * several notices.
 */
using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using GarbeNix.TaskFactory.Models;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.UI.Models {
    public class OutputExternalColumn : SourceOutputExternalColumn, IOutputColumn {
        private DataType _dataType;
        private int _length;
        private int _scale;
        private int _precision;
        private int _codePage;

        /// <summary>
        /// Only these types keep a nonzero Precision; ResetPropertiesForDataType zeroes it for
        /// every other type.
        /// </summary>
        private readonly DataType[] _canHavePrecision = new[] {
            DataType.DT_NUMERIC,
            DataType.DT_DECIMAL,
        };

        private readonly DataType[] _canHaveLength = new[] {
            DataType.DT_STR,
            DataType.DT_WSTR
        };

        private readonly DataType[] _canHaveScale = new[] { 
            DataType.DT_NUMERIC, 
            DataType.DT_DECIMAL,
            DataType.DT_DBTIME2,
            DataType.DT_DBTIMESTAMP2,
            DataType.DT_DBTIMESTAMPOFFSET
        };

        /// <summary>
        /// Hidden from property grids; reads and writes the inherited OutputColumnName.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public string Name {
            get { return OutputColumnName; }
            set { OutputColumnName = value; }
        }

        public DataType DataType {

            get { return _dataType; }
            set {
                // Stored before the reset because ResetPropertiesForDataType reads DataType.
                _dataType = value;
                ResetPropertiesForDataType();
                OnPropertyChanged("DataType");
            }
        }

        /// <summary>
        /// Example: switching to DT_WSTR sets Length to 255, clears CodePage, and zeroes Precision
        /// and Scale. Switching to DT_DECIMAL zeroes Length but leaves Precision and Scale as they
        /// were.
        /// </summary>
        private void ResetPropertiesForDataType() {
            if (this.DataType == DataType.DT_DBTIME2 || this.DataType == DataType.DT_DBTIMESTAMP2 || this.DataType == DataType.DT_DBTIMESTAMPOFFSET) {
                // Date and time types with scale start at 1; they are in _canHaveScale, so the
                // zeroing below keeps it.
                this.Scale = 1;

            }

            if (this.DataType == DataType.DT_BYTES || this.DataType == DataType.DT_STR || this.DataType == DataType.DT_WSTR) {
                this.Length = 255;
            }

            // DT_TEXT keeps an existing positive code page and only defaults to 1252 when none is
            // set.
            if (this.CodePage <= 0 && this.DataType == DataType.DT_TEXT) {
                this.CodePage = 1252;
            }

            if (this.CodePage > 0 && this.DataType == DataType.DT_NTEXT) {
                this.CodePage = 0;
            }

            // Only DT_STR and DT_TEXT keep a nonzero code page, so the DT_TEXT default set above
            // survives this check.
            if (this.CodePage != 0 && this.DataType != DataType.DT_STR && this.DataType != DataType.DT_TEXT) {
                this.CodePage = 0;
            }

            if (!this._canHaveLength.Contains(this.DataType) && this.Length != 0)
                this.Length = 0;
            if (!this._canHavePrecision.Contains(this.DataType) && this.Precision != 0)
                this.Precision = 0;
            if (!this._canHaveScale.Contains(this.DataType) && this.Scale != 0)
                this.Scale = 0;

        }


        public int Length {
            get { return _length; }
            set {
                _length = value;
                OnPropertyChanged("Length");
            }
        }

        public int Scale {
            get { return _scale; }
            set {
                _scale = value;
                OnPropertyChanged("Scale");
            }
        }

        public int Precision {
            get { return _precision; }
            set {   
                _precision = value;
                OnPropertyChanged("Precision");
            }
        }

        [DisplayName("Code Page")]
        public int CodePage {
            get { return _codePage; }
            set {
                _codePage = value;
                OnPropertyChanged("CodePage");
            }
        }
    }
}
