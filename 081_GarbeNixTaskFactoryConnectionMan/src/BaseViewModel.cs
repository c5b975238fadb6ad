/*
 * Gives MVVM Light view models a helper that turns an enum type into ListItem entries for binding.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public class BaseViewModel : ViewModelBase
    {
        /// <summary>
        /// Drops excluded values by their int form before reading attributes. Text comes from the
        /// Description attribute or else the raw member name, with underscores kept. Passing null
        /// for itemsToExclude excludes nothing.
        /// </summary>
        protected List<ListItem> GetListOfItemsFromEnum(Type enumType, int[] itemsToExclude = null)
        {
            var list = new List<ListItem>();
            foreach (object value in Enum.GetValues(enumType))
            {
                if (itemsToExclude == null || !itemsToExclude.Contains(Convert.ToInt32(value)))
                {
                    DescriptionAttribute[] attributes = (DescriptionAttribute[])value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
                    string name = string.Empty;
                    if (attributes.Length > 0)
                        name = attributes[0].Description;
                    else
                        name = Enum.GetName(enumType, value);
                    list.Add(new ListItem { Value = value, Text = name });
                }
            }
            return list;
        }
    }
}
