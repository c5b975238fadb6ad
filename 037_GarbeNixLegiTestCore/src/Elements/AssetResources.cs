/*
 * Builds CodeDOM expressions and statements that read embedded resources through a generated class
 * named "Resources". GetManifestResource and Get both return a property reference on that type.
 * The property name comes from the group's cleaned name plus its unique id, or from the asset's
 * own ResourceName. GetAndDeclare emits a comment followed by a typed local variable initialised
 * from Get.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Elements
{
    public static class AssetResources
    {
        #region Assets

        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Considered.")]
        public static CodePropertyReferenceExpression GetManifestResource(ITestGroup group)
        {
            if (group == null) throw new System.ArgumentNullException("group");

            return new CodePropertyReferenceExpression(new CodeTypeReferenceExpression("Resources"), GetManifestResourceName(group));
        }

        public static string GetManifestResourceName(INamedComponent group)
        {
            if (group == null) throw new System.ArgumentNullException("group");

            // The "N" Guid format gives 32 hex digits without hyphens or braces, so two groups
            // with the same cleaned name still get distinct resource names.
            return string.Format(CultureInfo.InvariantCulture, Strings.AssetResources_GetManifestResourceName_TestManifest__0___1_, NameCleaner.GetCleanName(group.Name), group.UniqueId.ToString("N"));
        }

        public static CodePropertyReferenceExpression Get(ITestAsset asset)
        {
            if (asset == null) throw new System.ArgumentNullException("asset");

            return new CodePropertyReferenceExpression(new CodeTypeReferenceExpression("Resources"), asset.ResourceName);
        }

        /// <summary>
        /// As an iterator, this method runs its null check only when the result is first
        /// enumerated, not at the call.
        /// </summary>
        public static IEnumerable<CodeStatement> GetAndDeclare(ITestAsset asset, string variableName)
        {
            if (asset == null) throw new System.ArgumentNullException("asset");

            // The comment text uses the current culture, unlike the invariant-culture resource
            // name.
            yield return new CodeCommentStatement(string.Format(CultureInfo.CurrentCulture, Strings.AssetResources_Read_asset__0_, asset.Name));
            yield return new CodeVariableDeclarationStatement(asset.StorageType, variableName, AssetResources.Get(asset));
        }

        #endregion
    }
}
