/*
 * Picks a status template from either a ReportMetadata's ReportingExecutionStatus or a bare
 * ReportingExecutionStatus value, so it works whether the bound item is the metadata object or the
 * status itself. Success and Aborted each get their own template, and Error, UnknownError and
 * FatalError share ErrorTemplate. Any other status gets EmptyDataTemplate.
 */
using System.Windows;
using System.Windows.Controls;

using GarbeNix.Common.Providers.Ssrs.Enums;
using GarbeNix.Common.Providers.Ssrs.Models;

using Telerik.Windows.Controls.GridView;

namespace GarbeNix.Common.Providers.Ssrs.DataTemplateSelectors
{
    public class ReportingExecutionStatusTemplateSelector : DataTemplateSelector
	{
		public ReportingExecutionStatusTemplateSelector()
		{
			// Starts out non-null so unlisted statuses still get a template; unlike the other
			// selector, this property has a public setter, so a caller may replace it or set it to
			// null.
			this.EmptyDataTemplate = new DataTemplate();
		}

		public DataTemplate SuccessTemplate { get; set; }

		public DataTemplate ErrorTemplate { get; set; }

		public DataTemplate AbortedTemplate { get; set; }

		public DataTemplate EmptyDataTemplate { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            ReportingExecutionStatus executionStatus;

            var reportMetadata = item as ReportMetadata;

            if (reportMetadata != null)
            {
                executionStatus = reportMetadata.ReportingExecutionStatus;
            }
            else if (item is ReportingExecutionStatus)
            {
                executionStatus = (ReportingExecutionStatus)item;
            }
            else
            {
				// Anything else, including a boxed value of a different enum, goes to the base
				// selector.
				return base.SelectTemplate(item, container);
			}

            switch (executionStatus)
            {
                case ReportingExecutionStatus.Success:
                    {
                        return this.SuccessTemplate;
                    }

				case ReportingExecutionStatus.Aborted:
					{
						return this.AbortedTemplate;
					}

				case ReportingExecutionStatus.Error:
			    case ReportingExecutionStatus.UnknownError:
			    case ReportingExecutionStatus.FatalError:
			    {
					return this.ErrorTemplate;
				}

                default:
					{
                        return this.EmptyDataTemplate;
                    }
            }
        }
	}
}
