/*
 * Attribute taking one string argument, which it neither stores nor uses.
 */
namespace App.PropertyEditors
{
    using System;

    internal class AssemblyInfoAttribute : Attribute
    {
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
