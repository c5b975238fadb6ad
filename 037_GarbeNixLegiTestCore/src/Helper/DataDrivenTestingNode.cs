/*
 * Presents a data driven data target as a supplemental node under a test object, so it can sit in
 * a tree with its own label and icon. Every IDataDrivenDataTarget member reads from or writes to
 * the wrapped target, so the node keeps no data of its own. Property change notifications from the
 * target are raised again by the node.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Media;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    public class DataDrivenTestingNode
        : TestObjectSupplementalNode, IDataDrivenDataTarget, INotifyPropertyChanged
    {
        /// <summary>
        /// Set once in the constructor and never null afterwards, so the forwarding members need no
        /// null checks.
        /// </summary>
        private readonly IDataDrivenDataTarget _target;

        /// <summary>
        /// Parsed once and shared by all instances, then passed to the base constructor as the
        /// node's icon.
        /// </summary>
        private static readonly Geometry DataSourceGeometry = Geometry.Parse(
            @"M1.4,17.6L9.4,17.6C9.3,18.3 9.2,19.0 9.2,19.7 9.2,21.5 9.6,23.1 10.3,24.7L1.4,24.7C0.6,24.7,0,24.0,0,23.3L0,19.1C0,18.3,0.6,17.6,1.4,17.6z M21.7,15.2C19.3,15.2 17.3,17.2 17.3,19.6 17.3,22.1 19.2,24.1 21.6,24.1 24.1,24.1 26.1,22.1 26.1,19.7 26.1,17.3 24.1,15.3 21.7,15.2z M21.7,9.0C22.7,9.0,23.6,9.2,24.4,9.4L24.8,11.7C25.6,12.0,26.4,12.5,27.1,13.1L29.3,12.2C30.6,13.5,31.5,15.1,32,16.9L30.1,18.4C30.2,18.8 30.2,19.3 30.2,19.7 30.2,20.2 30.2,20.6 30.1,21.1L31.9,22.6C31.4,24.3,30.5,25.9,29.2,27.2L27.0,26.3C26.3,26.9,25.5,27.3,24.7,27.7L24.3,30.0C23.4,30.2 22.5,30.3 21.6,30.3 20.7,30.3 19.8,30.2 18.9,29.9L18.6,27.6C17.7,27.3,16.9,26.8,16.2,26.2L14.0,27.1C12.8,25.8,11.9,24.2,11.4,22.4L13.3,21.0C13.2,20.5 13.1,20.1 13.1,19.6 13.2,19.1 13.2,18.7 13.3,18.3L11.4,16.8C11.9,15.0,12.9,13.4,14.1,12.2L16.3,13.0C17.0,12.4,17.8,12.0,18.7,11.7L19.1,9.3C19.9,9.1,20.8,9.0,21.7,9.0z M1.4,8.7L15.7,8.7C12.9,10.2,10.8,12.7,9.8,15.8L1.4,15.8C0.6,15.8,0,15.1,0,14.3L0,10.1C0,9.4,0.6,8.7,1.4,8.7z M4.2,1.8C3.3,1.8 2.5,2.6 2.5,3.5 2.5,4.4 3.3,5.1 4.2,5.1 5.1,5.1 5.8,4.4 5.8,3.5 5.8,2.6 5.1,1.8 4.2,1.8z M1.4,0L21.4,0C22.2,-1.3E-07,22.9,0.6,22.9,1.4L22.9,5.6C22.9,6.4,22.2,7.0,21.4,7.0L1.4,7.0C0.6,7.0,0,6.4,0,5.6L0,1.4C0,0.6,0.6,-1.3E-07,1.4,0z");

        /// <summary>Initializes a new instance of the <see cref="DataDrivenTestingNode"/> class.</summary>
        /// <param name="owner">Owner test object.</param>
        /// <param name="target">Underlying target object.</param>
        /// <exception cref="ArgumentNullException">If <paramref name="target"/> is <c>null</c>.</exception>
        public DataDrivenTestingNode(ITestObject owner, IDataDrivenDataTarget target)
            : base("Data Driven Source", "data driven source data", DataSourceGeometry, owner)
        {
            // The check runs before the event subscription below, so a null target fails here with
            // ArgumentNullException instead of a NullReferenceException.
            if (null == target) throw new ArgumentNullException(nameof(target));

            this._target = target;
            // The setters below raise nothing themselves; listeners bound to this node hear about
            // a change only when the target raises PropertyChanged.
            target.PropertyChanged += RaisePropertyChanged;
        }

        public IDataDrivenDataTarget Target => _target;

        private void RaisePropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            // The sender becomes this node, but the event args are passed on unchanged. Their
            // property names still match, because the node exposes the same property names as the
            // target.
            PropertyChanged?.Invoke(this, e);
        }
        #region Implementation of IDataDrivenDataTarget

        public Guid GridDataProviderId
        {
            get { return Target.GridDataProviderId; }
            set { Target.GridDataProviderId = value; }
        }

        public ITestStepAction Action
        {
            get { return Target.Action; }
            set { Target.Action = value; }
        }

        public string Query
        {
            get { return Target.Query; }
            set { Target.Query = value; }
        }

        public bool IsEnabled
        {
            get { return Target.IsEnabled; }
            set { Target.IsEnabled = value; }
        }

        public bool RequiresUpdate
        {
            get { return Target.RequiresUpdate; }
            set { Target.RequiresUpdate = value; }
        }

        public IEnumerable<GridColumn> Columns => Target.Columns;

        public void SetColumnData(IGrid sampleGrid)
        {
            Target.SetColumnData(sampleGrid);
        }

        /// <summary>
        /// Because this is forwarded, EffectiveOwningGroup and EffectiveOwningSuite give the same
        /// result for the node as for its target.
        /// </summary>
        public ITest OwningTest => Target.OwningTest;

        public void ApplySampleValues(IParameterProvider parameterProvider)
        {
            Target.ApplySampleValues(parameterProvider);
        }

        #endregion

        #region Implementation of INotifyPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
    }
}
