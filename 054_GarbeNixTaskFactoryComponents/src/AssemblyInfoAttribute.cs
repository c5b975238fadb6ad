/*
 * An internal attribute whose constructor takes one string and keeps nothing from it.
 */
using System;

namespace GarbeNix.TaskFactory.Components
{
  internal class AssemblyInfoAttribute : System.Attribute
  {
      public AssemblyInfoAttribute(string str)
      {

      }
  }
}
