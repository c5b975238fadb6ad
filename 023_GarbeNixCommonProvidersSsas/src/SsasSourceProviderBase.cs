/*
 * Abstract base whose subclasses report Azure availability and server version; the editor view
 * assigns EditFilter, and its view model raises it.
 */
using System;
using GarbeNix.Common.Sql.Interface;

namespace GarbeNix.Common.Providers.Ssas
{
	public abstract class SsasSourceProviderBase : ISsasSourceProvider
	{
		protected SsasSourceProviderBase()
		{
		}

		public abstract bool IsAzureAvailable { get; } 

		public abstract Enums.SqlServerVersion ServerVersion { get; }

		public Action EditFilter { get; set; }
	}
}
