/*
 * Hands out names that are unique within one set, ignoring case: reserved names and every name
 * already returned block reuse, and each request is cleaned, becomes "Unnamed" when blank, and
 * gets a numbered suffix on a clash.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Contracts.Generation;

namespace GarbeNix.LegiTest.CodeGeneration.Helper
{
    public class NameSet : INameSet
    {
        private readonly HashSet<string> usedNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        #region Public Methods

        public void ReserveNames(params string[] names)
        {
            names.Each(x => usedNames.Add(x));
        }

        public string GetUniqueName(string name)
        {
            return GetUniqueName(name, usedNames);
        }

        #endregion

        #region Private Methods

        private static string GetUniqueName(string name, ISet<string> usedNames)
        {
            name = NameCleaner.GetCleanName(name);

            if (string.IsNullOrWhiteSpace(name))
                name = "Unnamed";

            var candidateName = name;
            var tag = 2;

            // Suffixes start at 2 and always go on the cleaned base name: if Foo and Foo_2 are
            // taken, the result is Foo_3.
            while (usedNames.Contains(candidateName))
            {
                candidateName = name + "_" + tag;
                tag++;
            }

            usedNames.Add(candidateName);
            return candidateName;
        }

        #endregion
    }
}
