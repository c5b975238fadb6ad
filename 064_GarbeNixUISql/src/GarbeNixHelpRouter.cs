#region Using Directives

using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;

#endregion

// ReSharper disable once CheckNamespace
namespace GarbeNix.UI.Sql
{
    /// <summary>
    ///     Cleanly handles calls made to the help system.
    /// </summary>
    public static class GarbeNixHelpRouter
    {
        #region Public Methods

        /// <summary>
        ///     Takes the supplied <paramref name="helpUri"/> and creates a new process with the URI to launch
        ///     the web browser directing the user to navigate to the page.
        /// </summary>
        /// <param name="helpUri">
        ///     The <see cref="Uri"/> that should be navigated to by the web page.
        /// </param>
        /// <exception cref="ArgumentNullException">
        ///     Thrown when a valid <paramref name="helpUri"/> isn't given.
        /// </exception>
        public static void ShowHelp(Uri helpUri)
        {
            // A null Uri would otherwise fail inside ToString, so the argument error is raised
            // here with the parameter name instead.
            if (helpUri == null)
            {
                throw new ArgumentNullException("helpUri");
            }

            // Process.Start with a URI string hands it to the shell, which opens the default
            // browser for http and https addresses.
            Process.Start(helpUri.ToString());
        }

        /// <summary>
        ///     Creates a new <see cref="Uri"/> based on the <paramref name="uriOfHelpPage"/> and starts a 
        ///     new <see cref="Process"/> that starts the default web browser with the new destination at the help portal.
        /// </summary>
        /// <param name="uriOfHelpPage">
        ///     The URI of the help page that is being requested.
        /// </param>
        public static void ShowHelp(string uriOfHelpPage)
        {
            Uri helpUri;

            // RelativeOrAbsolute accepts almost any text, so a relative result can still reach
            // Process.Start; only text that TryCreate rejects is dropped, and then nothing happens
            // and no error is raised.
            if (Uri.TryCreate(uriOfHelpPage, UriKind.RelativeOrAbsolute, out helpUri))
            {
                ShowHelp(helpUri);
            }
        }

        /// <param name="uriOfHelpPage">
        ///     The URI of the help page that is being requested.
        /// </param>
        /// <param name="helpTopicId">
        ///     The help topic ID that is being requested.
        /// </param>
        [SuppressMessage(
            "Microsoft.Design",
            "CA1054:UriParametersShouldNotBeStrings",
            MessageId = "0#",
            Justification = "Has overload for URI"
            )]
        [SuppressMessage(
            "Microsoft.Usage", 
            "CA1801:ReviewUnusedParameters", 
            MessageId = "helpTopicId",
            Justification = "TODO: Not sure why this isn't used"
            )]
        public static void ShowHelp(string uriOfHelpPage, string helpTopicId)
        {
            Uri helpUri;

            // The topic ID plays no part here; the call behaves exactly like the single-string
            // overload.
            if (Uri.TryCreate(uriOfHelpPage, UriKind.RelativeOrAbsolute, out helpUri))
            {
                ShowHelp(helpUri);
            }
        }

        #endregion
    }
}
