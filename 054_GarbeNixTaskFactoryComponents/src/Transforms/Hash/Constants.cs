/*
 * Holds the fixed strings for the hash transform: its designer identity (UI type, icon resource,
 * display name, description) and the names and help texts of its custom properties, which
 * HashTransform uses when it creates and reads those properties.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    public class Constants
    {
        public const string Version = "120";
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.Hash.HashTransformUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.HashTransform.ico";
        public const string DisplayName = "TF Hash Transform";
        public const string Description = "The Hash Transform combines input data into a hash using a hashing algorithm.";

        public const string NullValueCharacter = "Null Value Character";
        public const string NullValueCharacterDescription = "Will replace null values with a value so the concatenation of values with a null doesn't result in a null value.";

        public const string SeparatorCharacter = "Separator Character";
        public const string SeparatorCharacterDescription = "Defines what character will be used to concatenate values together.";

        public const string EnablePadding = "Enable Padding";
        public const string EnablePaddingDescription = "Will add space padding to DT_STR and DT_WSTR.";

        /// <summary>
        /// Per-output-column property names: HashType stores a Hasher.HashType value as an int, and
        /// InputIDs stores a comma-separated list of input lineage IDs, each optionally prefixed
        /// with '#'.
        /// </summary>
        public const string OutputColumnHashType = "HashType";
        public const string OutputColumnInputIDs = "InputIDs";
    }
}
