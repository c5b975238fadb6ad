/*
 * Bundles the quick fixes of one fix type so a single UI command can apply them all. The
 * constructor copies the given fixes into an observable collection and wires ApplyFixesCommand to
 * ApplyFixes, which calls ApplyFixAction on every fix in the collection. ItemText labels the
 * command with the type name and the current count.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Elements
{
    public class QuickFixGroup : IQuickFixGroup
    {
        #region Fields

        private readonly string _fixTypeName;
        private readonly ObservableCollection<IQuickFix> _quickFixes;
        private readonly RelayCommand _applyFixesCommand;

        #endregion

        #region Constructors

        public QuickFixGroup(string fixTypeName, IEnumerable<IQuickFix> quickFixes)
        {
            // Null, empty and whitespace-only names are all rejected with the same
            // ArgumentNullException.
            if (string.IsNullOrWhiteSpace(fixTypeName))
            {
                throw new ArgumentNullException("fixTypeName");
            }

            this._fixTypeName = fixTypeName;
            // Takes a copy of the sequence, so later changes to the source are not seen here; a
            // null sequence makes this constructor throw.
            this._quickFixes = new ObservableCollection<IQuickFix>(quickFixes);
            this._applyFixesCommand = new RelayCommand(ApplyFixes);
        }

        #endregion

        #region Properties

        public string FixTypeName
        {
            get { return this._fixTypeName; }
        }

        public ObservableCollection<IQuickFix> QuickFixes
        {
            get { return this._quickFixes; }
        }

        public string ItemText
        {
            // The count is read on every get, e.g. type "Rename" with 3 fixes gives: Apply all
            // "Rename" fixes (3).
            get { return string.Format(CultureInfo.CurrentCulture, "Apply all \"{0}\" fixes ({1})", this.FixTypeName, this.QuickFixes.Count); }
        }

        public RelayCommand ApplyFixesCommand
        {
            get { return this._applyFixesCommand; }
        }

        #endregion

        #region Apply Fixes

        public void ApplyFixes()
        {
            this.QuickFixes.Each(x => x.ApplyFixAction());
        }

        #endregion
    }
}
