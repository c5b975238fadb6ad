/*
 * Copies an SSIS virtual input's name, ID and columns into plain objects. It builds one
 * VirtualInputColumn per column, in the order the pipeline's column collection enumerates them.
 * The properties stay settable, and the parameterless constructor gives an empty column list to
 * fill by hand.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// A runtime wrapper for the transformation virtual inputs
    /// </summary>
    public class VirtualInput
    {
        #region fields

        private string _name;
        private int _id;
        private IList<VirtualInputColumn> _inputColumns;

        #endregion

        #region ctors       

        public VirtualInput()
        {
            // The empty list lets callers add columns without a null check.
            VirtualInputColumns = new List<VirtualInputColumn>();
        }

        /// <summary>
        /// No argument check is made, so a null input throws NullReferenceException at the first
        /// property read.
        /// </summary>
        public VirtualInput(IDTSVirtualInput100 input)
        {
            Name = input.Name;
            ID = input.ID;
            VirtualInputColumns = new List<VirtualInputColumn>();

            // The collection is walked through the non-generic IEnumerable, so each item comes
            // back as object and is cast to IDTSVirtualInputColumn100 below.
            var e = ((IEnumerable)input.VirtualInputColumnCollection).GetEnumerator();

            try
            {
                while (e.MoveNext())
                {
                    var inputColumn = (IDTSVirtualInputColumn100)e.Current;
                    // The new column's ParentInput is not set here and stays null.
                    VirtualInputColumns.Add(new VirtualInputColumn(inputColumn));
                }
            }
            finally
            {              
                // A non-generic IEnumerator is not IDisposable by type. It is disposed only when
                // the runtime object implements IDisposable, and the finally block does this even
                // when a column constructor throws.
                var disposable = e as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }           
        }

        #endregion
        

        #region properties

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }

        public IList<VirtualInputColumn> VirtualInputColumns
        {
            get { return _inputColumns; }
            set { _inputColumns = value; }
        }

        #endregion
    }
}
