/*
 * Shows a smart tag session as a clickable control. The control displays the session's image and
 * turns its tip text into tip content. A click activates the session as a non-keyboard activation.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    /// <summary>
    /// Interaction logic for SmartTagControl.xaml
    /// </summary>
    public partial class SmartTagControl
    {
        private readonly SqlSmartTagSession _session;

        public SmartTagControl(SqlSmartTagSession session)
        {
            if (session == null)
                throw new ArgumentNullException("session");

            InitializeComponent();

            _session = session;
            var imageControl = SqlImageHelper.GetImageControl(session.ImageIndex);
            // With no image for the index, the content is left as the XAML defines it.
            if (imageControl != null)
            {
                imageControl.Margin = new Thickness(2);
                Content = imageControl;
            }

            // Blank tip text leaves TipContent null.
            if (!string.IsNullOrWhiteSpace(session.TipContent))
            {
                TipContent = ContentProviderFactory.CreateContentProvider(session.TipContent).GetContent();
                var element = TipContent as FrameworkElement;
                if (element != null)
                    element.Margin = new Thickness(2, 0, 2, 0);
            }

            Click += OnClick;
        }

        private void OnClick(object sender, RoutedEventArgs routedEventArgs)
        {
            // Passing false takes the mouse path, so a session with one context-menu action runs
            // that action directly.
            _session.Activate(false);
        }

        public object TipContent { get; private set; }
    }
}
