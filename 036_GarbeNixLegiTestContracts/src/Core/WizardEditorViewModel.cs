using System;
using System.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Holds a forward and a backward validator per step. A validator receives the continuation and
	/// navigation goes ahead only if it calls it.
	/// </summary>
	public class WizardEditorViewModel<T> : MessengerViewModel
	{
		private readonly Dictionary<T, Action<Action>> _forwardValidators;
		private readonly Dictionary<T, Action<Action>> _backwardValidators;

		public WizardEditorViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestSuite targetSuite, ITestGroup targetGroup, ITest targetTest) 
			: base(Guid.NewGuid(), dispatcher, dialogProvider)
		{
			TargetSuite = targetSuite;
			TargetGroup = targetGroup;
			TargetTest = targetTest;
			_forwardValidators = new Dictionary<T, Action<Action>>();
			_backwardValidators = new Dictionary<T, Action<Action>>();
		}

		/// <summary>
		/// Gets the test suite which is being edited. Will never be null.
		/// </summary>
		public ITestSuite TargetSuite { get; private set; }

		/// <summary>
		/// Gets the test group which is being edited if applicable, otherwise null.
		/// </summary>
		public ITestGroup TargetGroup { get; private set; }

		/// <summary>
		/// Gets the test which is being edited if applicable, otherwise null.
		/// </summary>
		public ITest TargetTest { get; private set; }

		protected void RegisterForwardValidator(T step, Action<Action> validator)
		{
			// Registering again for the same step replaces the earlier validator.
			_forwardValidators[step] = validator;
		}

		protected void RegisterBackwardValidator(T step, Action<Action> validator)
		{
			_backwardValidators[step] = validator;
		}

		private const string IsBusyPropertyName = "IsBusy";
		private bool _isBusy;
		/// <summary>
		/// Sets and gets the IsBusy property.
		/// Changes to that property's value raise the PropertyChanged event. 
		/// </summary>
		public bool IsBusy
		{
			get { return _isBusy; }
			set
			{
				if (_isBusy == value)
				{
					return;
				}
				
				_isBusy = value;
				RaisePropertyChanged(IsBusyPropertyName);
			}
		}

		private const string WizardStepPropertyName = "WizardStep";
		private T _wizardStep;
		/// <summary>
		/// Sets and gets the "WizardStep".
		/// The editor intending to use this view model will update this.
		/// </summary>
		public T WizardStep
		{
			get { return _wizardStep; }
			set
			{
				// Calls Equals on the current value, so a reference-type T with a null current
				// step throws here.
				if (_wizardStep.Equals(value))
					return;
				_wizardStep = value;
				RaisePropertyChanged(WizardStepPropertyName);
			}
		}

		/// <summary>
		/// Provides internal check that verifies page navigation is valid before moving to the next page.
		/// </summary>
		public void CheckForwardNavigation(Action onComplete)
		{
			RunValidator(onComplete, _forwardValidators);
		}

		/// <summary>
		/// Provides internal check that verifies page navigation is valid before moving to the last page.
		/// </summary>
		public void CheckBackwardNavigation(Action onComplete)
		{
			RunValidator(onComplete, _backwardValidators);
		}

		/// <summary>
		/// A step with no registered validator lets navigation go ahead at once.
		/// </summary>
		private void RunValidator(Action onComplete, IDictionary<T, Action<Action>> forwardValidators)
		{
			Action<Action> onBeforeNavigateForward;
			if (forwardValidators.TryGetValue(WizardStep, out onBeforeNavigateForward))
			{
				onBeforeNavigateForward(onComplete);
			}
			else
			{
				onComplete.Raise();
			}
		}

		private const string ValidateExecutionTimePropertyName = "ValidateExecutionTime";
		private bool _validateExecutionTime = true;
		public bool ValidateExecutionTime
		{
			get { return _validateExecutionTime; }
			set
			{
				if (_validateExecutionTime == value)
				{
					return;
				}
				
				_validateExecutionTime = value;
				RaisePropertyChanged(ValidateExecutionTimePropertyName);
			}
		}

		private const string MaximumExecutionTimePropertyName = "MaximumExecutionTime";
		/// <summary>
		/// Starts at 10; no range check is applied to new values.
		/// </summary>
		private int _maximumExecutionTime = 10;
		public int MaximumExecutionTime
		{
			get { return _maximumExecutionTime; }
			set
			{
				if (_maximumExecutionTime == value)
				{
					return;
				}
				
				_maximumExecutionTime = value;
				RaisePropertyChanged(MaximumExecutionTimePropertyName);
			}
		}
	}
}
