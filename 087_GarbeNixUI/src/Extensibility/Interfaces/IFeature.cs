/*
 * Describes a pluggable feature to the host. It covers display data (title, description, noun,
 * images), product role and technology tags, file types, options, and flags for listing, saving,
 * single-instance use and start-page use. CreateControl builds the working content. Some members
 * are marked ParticipationRequired or ParticipationOptional.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using GarbeNix.Common.Interfaces;
using GarbeNix.Common.Options;
using GarbeNix.UI.Enums;
using GarbeNix.UI.Events.Global;

namespace GarbeNix.UI.Extensibility.Interfaces
{
    public interface IFeature
    {
        [ParticipationRequired]
        IEnumerable<IUserActionCategory> ActionCategories { get; }
        [ParticipationOptional]
        IEnumerable<IStatusBarLabel> AdditionalStatusBarLabels { get; }
        string Description { get; }
        [ParticipationOptional]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Listable", Justification = "Correct.")]
        bool IsListable { get; }
        [ParticipationOptional]
        bool IsSavable { get; }
        [ParticipationOptional]
        bool IsSingleton { get; }
        [ParticipationRequired]
        bool IsStartPage { get; }
        string ItemNoun { get; }
        Image LargeImage { get; }
        IOptionCategoryCollection Options { get; }
        string ProductName { get; }
        /// <summary>
        /// Each enumerable holds enum values whose default member is Unknown.
        /// </summary>
        IEnumerable<ProductRoleType> ProductRoleTypes { get; }
        Image SmallImage { get; }
        IEnumerable<IFileType> SupportedFileTypes { get; }
        string TechnologyName { get; }
        IEnumerable<TechnologyType> TechnologyTypes { get; }
        string Title { get; }
        Guid UniqueId { get; }
        /// <summary>
        /// Receives the hosting tab, which itself exposes Feature, plus the startup context.
        /// </summary>
        IContentControl CreateControl(IFeatureTab host, IStartupContext context);
    }
}
