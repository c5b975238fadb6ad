/*
 * Key gesture that matches a two-step chord: a modifier plus first key, then the second key.
 * Matches keeps state between key events, so the order of incoming events decides the result.
 */
using System.Windows;
using System.Windows.Input;

namespace GarbeNix.SqlEditor.Helper
{
    internal class KeyChordGesture : KeyGesture
    {
        private readonly Key _key;
        /// <summary>
        /// Set when the first step matches. The very next non-repeat key event clears it, whichever
        /// key that is.
        /// </summary>
        private bool _gotFirstGesture;
        private readonly InputGesture _firstGesture;

        public KeyChordGesture(ModifierKeys modifier, Key firstKey, Key secondKey)
            : base(Key.None)
        {
            _firstGesture = new KeyGesture(firstKey, modifier);
            _key = secondKey;
        }

        public override bool Matches(object obj, InputEventArgs inputEventArgs)
        {
            var args = inputEventArgs as KeyEventArgs;
            if (args == null || args.IsRepeat)
            {
                return false;
            }
            if (_gotFirstGesture)
            {
                _gotFirstGesture = false;
                if (args.Key == _key)
                {
                    inputEventArgs.Handled = true;
                }
                return args.Key == _key;
            }
            // The first step only marks the event handled and returns false; the match is reported
            // on the second step.
            _gotFirstGesture = _firstGesture.Matches(null, inputEventArgs);
            if (_gotFirstGesture)
            {
                inputEventArgs.Handled = true;
            }
            return false;
        }
    }
}
