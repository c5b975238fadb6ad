using System.Collections.Generic;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	/// <summary>
	/// Gives each object type name one integer key, so that the many tree rows keep a key in
	/// place of their own copy of the name.
	/// </summary>
	internal static class TypeNameRegistry
	{
		private static readonly object s_lock = new object();
		private static readonly Dictionary<string, int> s_keys = new Dictionary<string, int>();
		private static readonly List<string> s_names = new List<string>();

		public static int GetByName(string typeName)
		{
			typeName = typeName ?? string.Empty;
			lock (s_lock)
			{
				int key;
				if (!s_keys.TryGetValue(typeName, out key))
				{
					key = s_names.Count;
					s_names.Add(typeName);
					s_keys[typeName] = key;
				}

				return key;
			}
		}

		public static string GetByKey(int key)
		{
			lock (s_lock)
			{
				return s_names[key];
			}
		}
	}
}
