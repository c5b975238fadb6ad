/*
 * A view model for a suggested correction or action shown in the UI. The constructor chosen
 * decides its kind: a fix has an "Issue: " header and an action description, while a plain action
 * has both empty. Its Command wraps the supplied delegate so a bound control can run it. All state
 * is set in the constructors and exposed through read-only properties.
 */
using System;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Elements
{
    public class QuickFix : ViewModelBase, IQuickFix
    {
        private readonly string _fixTypeName;
        private readonly string _issueDescription;
        private readonly string _actionDescription;
        private readonly string _issueHeader;
        private readonly Action _applyFixAction;
        private readonly ICommand _command;

        // Fix constructor
        public QuickFix(string fixTypeName, string issueDescription, string actionDescription, Action applyFixAction)
        {
            // The type name is rejected when blank or whitespace, but the descriptions only when
            // null or empty, so a whitespace-only description is accepted.
            if (String.IsNullOrWhiteSpace(fixTypeName))
                throw new ArgumentNullException("fixTypeName");
            if( String.IsNullOrEmpty(issueDescription))
                throw new ArgumentNullException("issueDescription");
            if (String.IsNullOrEmpty(actionDescription))
                throw new ArgumentNullException("actionDescription");
            if (applyFixAction == null)
                throw new ArgumentNullException("applyFixAction");

            IsFix = true;
            _issueHeader = "Issue: ";
            _fixTypeName = fixTypeName;
            _issueDescription = issueDescription;
            _actionDescription = actionDescription;
            _applyFixAction = applyFixAction;
            // The delegate field is assigned just above, and the ApplyFixAction getter reads it
            // here; moving this line earlier would give the command null.
            _command = new RelayCommand(ApplyFixAction);
        }

        //Action constructor
        public QuickFix(string fixTypeName, string issueDescription, Action applyFixAction)
        {
            if (String.IsNullOrWhiteSpace(fixTypeName))
                throw new ArgumentNullException("fixTypeName");
            if (String.IsNullOrEmpty(issueDescription))
                throw new ArgumentNullException("issueDescription");
            if (applyFixAction == null)
                throw new ArgumentNullException("applyFixAction");

            IsFix = false;
            // The header and action description are empty strings rather than null, so every
            // property returns a value for action entries too.
            _issueHeader = String.Empty;
            _fixTypeName = fixTypeName;
            _issueDescription = issueDescription;
            _actionDescription = String.Empty;
            _applyFixAction = applyFixAction;
            _command = new RelayCommand(ApplyFixAction);
        }

        public string FixTypeName
        {
            get { return _fixTypeName; }
        }

        public string IssueDescription
        {
            get { return _issueDescription; }
        }

        public string ActionDescription
        {
            get { return _actionDescription; }
        }

        /// <summary>
        /// A getter-only auto-property that can be assigned only in the constructors; it is true
        /// only for the four-argument form.
        /// </summary>
        public bool IsFix { get; }

        public string IssueHeader
        {
            get { return _issueHeader; }
        }

        public Action ApplyFixAction
        {
            get { return _applyFixAction; }
        }

        public ICommand Command
        {
            get { return _command; }
        }
    }
}
