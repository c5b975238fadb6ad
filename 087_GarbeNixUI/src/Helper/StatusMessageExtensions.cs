using System;
using System.Drawing;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Events.Global;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Extensions for the <see cref="GarbeNix.Common.Messages.StatusMessageType"/> enum.
    /// </summary>
    public static class StatusMessageExtensions
    {
        /// <summary>
        /// Returns the display name for the <see cref="StatusMessageType"/>.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>The display name of the enum type.</returns>
        public static string GetDescription(this StatusMessageType type)
        {
            // Debug shares the Information caption, so debug messages are labelled as information
            // rather than getting a caption of their own.
            switch (type)
            {
                case StatusMessageType.Information:
                case StatusMessageType.Debug:
                    {
                        return Strings.StatusMessageExtensions_Info;
                    }

                case StatusMessageType.Warning:
                    {
                        return Strings.StatusMessageExtensions_Warning;
                    }

                case StatusMessageType.Error:
                    {
                        return Strings.StatusMessageExtensions_Error;
                    }

                case StatusMessageType.Start:
                    {
                        return Strings.StatusMessageExtensions_Start;
                    }

                case StatusMessageType.Stop:
                    {
                        return Strings.StatusMessageExtensions_Stop;
                    }

                case StatusMessageType.Success:
                    {
                        return Strings.StatusMessageExtensions_Success;
                    }

                // Any value not listed here, including a member added to the enum later, gets a
                // null caption, so callers must handle null.
                default:
                    {
                        return null;
                    }
            }
        }

        /// <summary>
        /// Returns the background color based on the type.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>A color describing the type.</returns>
        public static Color GetFillColor(this StatusMessageType type)
        {
            // This switch uses the same case grouping as the caption and image switches, so the
            // caption, colour and icon of a type stay in step.
            switch (type)
            {
                case StatusMessageType.Information:
                case StatusMessageType.Debug:
                    {
                        return Color.RoyalBlue;
                    }

                case StatusMessageType.Warning:
                    {
                        return Color.Goldenrod;
                    }

                case StatusMessageType.Error:
                    {
                        return Color.DarkRed;
                    }

                // Start and Success share the same green, so the fill colour alone cannot tell
                // them apart.
                case StatusMessageType.Start:
                    {
                        return Color.Green;
                    }

                case StatusMessageType.Stop:
                    {
                        return Color.DarkBlue;
                    }

                case StatusMessageType.Success:
                    {
                        return Color.Green;
                    }

                // An unlisted type falls back to white instead of throwing, so the caller always
                // gets a usable colour.
                default:
                    {
                        return Color.White;
                    }
            }
        }

        /// <summary>
        /// Gets the image for the <see cref="StatusMessageType"/>.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <returns>The image, in 16x16 pixel scale.</returns>
        public static Image GetImage(this IStatusMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            // Only the message type decides the icon, so two messages of the same type always get
            // the same image.
            return GetImage(message.MessageType);
        }

        /// <summary>
        /// Gets the image for the <see cref="StatusMessageType"/>.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>The image, in 16x16 pixel scale.</returns>
        public static Image GetImage(this StatusMessageType type)
        {
            switch (type)
            {
                case StatusMessageType.Information:
                case StatusMessageType.Debug:
                    {
                        return Properties.MetroImages.Info16;
                    }

                case StatusMessageType.Warning:
                    {
                        return Properties.MetroImages.Warning16;
                    }

                case StatusMessageType.Error:
                    {
                        return Properties.MetroImages.Error16;
                    }

                case StatusMessageType.Start:
                    {
                        return Properties.MetroImages.Start16;
                    }

                case StatusMessageType.Stop:
                    {
                        return Properties.MetroImages.Stop16;
                    }

                case StatusMessageType.Success:
                    {
                        return Properties.MetroImages.Success16;
                    }

                // An unlisted type gives no image, and the status-bar element built from it then
                // carries a null image.
                default:
                    {
                        return null;
                    }
            }
        }

        /// <summary>
        /// Gets the large image for the <see cref="StatusMessageType"/>.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <returns>The image, in a 32x32 pixel scale.</returns>
        public static Image GetLargeImage(this IStatusMessage message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            return GetLargeImage(message.MessageType);
        }

        /// <summary>
        /// Gets the large image for the <see cref="StatusMessageType"/>.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>The image, in a 32x32 pixel scale.</returns>
        public static Image GetLargeImage(this StatusMessageType type)
        {
            switch (type)
            {
                case StatusMessageType.Information:
                case StatusMessageType.Debug:
                    {
                        return Resources.Info32;
                    }

                case StatusMessageType.Warning:
                    {
                        return Resources.Warning32;
                    }

                case StatusMessageType.Error:
                    {
                        return Resources.Error32;
                    }

                case StatusMessageType.Start:
                    {
                        return Properties.MetroImages.Start32;
                    }

                case StatusMessageType.Stop:
                    {
                        return Properties.MetroImages.Stop32;
                    }

                case StatusMessageType.Success:
                    {
                        return Properties.MetroImages.Success32;
                    }

                // As with the small icon, an unlisted type gives null instead of throwing.
                default:
                    {
                        return null;
                    }
            }
        }

        /// <summary>
        /// Converts a <see cref="IStatusMessage"/> message into a <see cref="StatusBarElementMessage"/>.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="instanceKey">The instance key.</param>
        /// <param name="elementKey">The element key.</param>
        /// <returns>A <see cref="StatusBarElementMessage"/> representing the status message.</returns>
        public static StatusBarElementMessage ToStatusBarElementMessage(this IStatusMessage message, Guid instanceKey, string elementKey)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            // The key is checked for null only; the one-argument overload passes an empty string,
            // which is allowed through.
            if (elementKey == null)
            {
                throw new ArgumentNullException("elementKey");
            }

            // The small icon is used here, not the large one. Extra info is passed only when the
            // message says it has some; otherwise it is null, whatever ExtraInfoMessage holds.
            return new StatusBarElementMessage(
                instanceKey,
                elementKey,
                message.Text,
                message.GetImage(),
                message.IsPersistent,
                message.HasExtraInfo ? message.ExtraInfoMessage : null);
        }

        /// <summary>
        /// Converts a <see cref="IStatusMessage"/> message into a <see cref="StatusBarElementMessage"/>.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="instanceKey">The instance key.</param>
        /// <returns>A <see cref="StatusBarElementMessage"/> representing the status message.</returns>
        public static StatusBarElementMessage ToStatusBarElementMessage(this IStatusMessage message, Guid instanceKey)
        {
            // Delegates with an empty element key, so every call of this overload for the same
            // instance key uses the same key.
            return message.ToStatusBarElementMessage(instanceKey, string.Empty);
        }
    }
}
