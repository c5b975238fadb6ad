/*
 * One wizard page identified by a step value of type T. The name is required, a null description
 * becomes an empty string, and IsActive is the only mutable state, raising a change notification.
 */
using System;
using GarbeNix.UI.Sql.ViewModels;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Wizards
{
    public class WizardPage<T> : AlsavioViewModelBase, IWizardPage<T>
    {
        #region Properties

        public string Name
        {
            get
            {
                return m_name;
            }
        }

        public string Description
        {
            get
            {
                return m_description;
            }
        }

        public T Step
        {
            get
            {
                return m_step;
            }
        }

        public bool IsActive
        {
            get
            {
                return m_isActive;
            }
            set
            {
                // Assigning the current value raises no PropertyChanged, so bound views are not
                // refreshed needlessly.
                if (m_isActive == value)
                    return;

                m_isActive = value;

                RaisePropertyChanged("IsActive");
            }
        }
        #endregion

        #region Fields

        private readonly string m_name;
        private readonly string m_description;
        private readonly T m_step;

        private bool m_isActive;

        #endregion

        #region Constructors

        public WizardPage(string name, string description, T step)
        {
            // An empty name also throws ArgumentNullException, not only null.
            if (String.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");

            m_name = name;
            // The step value is stored without any check, so a default T is accepted.
            m_step = step;
            m_description = description ?? String.Empty;
        }
        #endregion
    }
}
