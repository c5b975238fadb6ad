/*
 * Extension methods that invoke an Action delegate of zero to four parameters only when it is not
 * null, so a null delegate is skipped without error.
 */
namespace GarbeNix.Common.Helper
{
    using System;

    public static class ActionExtensions
    {
        /// <summary>
        /// The delegate arrives as a parameter, so the null check and the call use the same
        /// reference even if the field it came from is reassigned in between.
        /// </summary>
        public static void Raise(this Action action)
        {
            if (action != null)
            {
                action();
            }
        }

        public static void Raise<T>(this Action<T> action, T parameter)
        {
            if (action != null)
            {
                action(parameter);
            }
        }

        public static void Raise<T1, T2>(this Action<T1, T2> action, T1 parameter1, T2 parameter2)
        {
            if (action != null)
            {
                action(parameter1, parameter2);
            }
        }

        public static void Raise<T1, T2, T3>(this Action<T1, T2, T3> action, T1 parameter1, T2 parameter2, T3 parameter3)
        {
            if (action != null)
            {
                action(parameter1, parameter2, parameter3);
            }
        }

        public static void Raise<T1, T2, T3, T4>(this Action<T1, T2, T3, T4> action, T1 parameter1, T2 parameter2, T3 parameter3, T4 parameter4)
        {
            if (action != null)
            {
                action(parameter1, parameter2, parameter3, parameter4);
            }
        }
    }
}
