/*
 * Holds the fixed strings the hash transform component uses: the assembly-qualified name of its
 * editor UI type, the embedded icon resource name, the display text, and the labels and
 * descriptions of its user-set properties and output column properties.
 */
using Microsoft.SqlServer.Dts.Pipeline;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    public class Constants
    {
        /// <summary>
        /// Every part of an assembly-qualified name must match the built UI assembly for the type
        /// to resolve: type, assembly, version, culture and public key token.
        /// </summary>
        public const string UiTypeName =
            "GarbeNix.TaskFactory.Components.UI.Transforms.Hash.HashTransformUI, " +
            "GarbeNix.TaskFactory.Components140.UI, " +
            "Version=1.0.0.0, Culture=neutral, " +
            "PublicKeyToken=47acf905d0337c39";

        public const string IconFile =
            "GarbeNix.TaskFactory.Components.Resources.HashTransform.ico";

        public const string DisplayName = "TF Hash Transform";
        public const string Description = "The Hash Transform combines input data into a hash using a hashing algorithm.";
        /// <summary>
        /// Each label constant is paired with the Description constant that follows it.
        /// </summary>
        public const string NullValueCharacter = "Null Value Character";
        public const string NullValueCharacterDescription = "Will replace null values with a value so the concatenation of values with a null doesn't result in a null value.";
        public const string SeparatorCharacter = "Separator Character";
        public const string SeparatorCharacterDescription = "Defines what character will be used to concatenate values together.";
        public const string EnablePadding = "Enable Padding";
        public const string EnablePaddingDescription = "Will add space padding to DT_STR and DT_WSTR.";


        public const string OutputColumnHashType = "HashType";
        public const string OutputColumnInputIDs = "InputIDs";    
    }
}
