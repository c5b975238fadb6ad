/*
 * Abstract WPF user control for editing a generator, whose commit result arrives through a
 * callback rather than a return value.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace GarbeNix.DataGeneration.Contracts
{
    public abstract class GeneratorEditor : UserControl
    {
        public abstract void TryCommit(Action<bool> onComplete);

        /// <summary>
        /// Returns false unless a subclass overrides it.
        /// </summary>
        public virtual bool Cancel()
        {
            return false;
        }
    }
}
