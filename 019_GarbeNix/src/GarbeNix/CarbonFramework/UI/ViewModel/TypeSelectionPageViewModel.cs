using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ComparisonDocumentation;
using GalaSoft.MvvmLight.Command;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Messages;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	/// <summary>
	/// First page of the filter window: lists the provider's object types, each included or
	/// excluded, and hands the excluded type names on with Next.
	/// </summary>
	internal class TypeSelectionPageViewModel : MessengerViewModel
	{
		public TypeSelectionPageViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IEnumerable<TypeDescriptor> availableTypeNames, IFilterProvider existingFilterProvider)
			: base(token, dispatcher, dialogProvider)
		{
			if (availableTypeNames == null)
			{
				throw new ArgumentNullException("availableTypeNames");
			}

			TypeNames = new ObservableCollection<TypeNameModel>(availableTypeNames.Select(x => new TypeNameModel(x, existingFilterProvider)));

			NextCommand = new RelayCommand(Next);
			CancelCommand = new RelayCommand(Cancel);
			SelectAllCommand = new RelayCommand(() => TypeNames.Each(x => x.FilterState = FilterState.Included));
			SelectNoneCommand = new RelayCommand(() => TypeNames.Each(x => x.FilterState = FilterState.Excluded));
		}

		public RelayCommand CancelCommand { get; private set; }

		public RelayCommand NextCommand { get; private set; }

		public RelayCommand SelectAllCommand { get; private set; }

		public RelayCommand SelectNoneCommand { get; private set; }

		public ObservableCollection<TypeNameModel> TypeNames { get; private set; }

		private void Cancel()
		{
			SendMessage(new FilterPageCancelledMessage());
		}

		private void Next()
		{
			SendMessage(new TypeExclusionList(TypeNames.Where(x => x.FilterState == FilterState.Excluded).Select(x => x.FullName).ToList()));
		}
	}
}
