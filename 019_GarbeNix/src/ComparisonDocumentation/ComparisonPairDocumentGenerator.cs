/*
 * Turns a tree of comparison pairs into a rendered document and reports its progress through
 * events. Generate first builds a summary topic. GenerateTopic then mirrors the pair tree as
 * nested topics that hold only a title, a state image and the pair in Tag. The constructor hands
 * PreRender, PostRender and PreFinalization to a StreamRenderer as callbacks. PreRender reads each
 * Tag to add the child-object, properties and references sections and to advance progress, and
 * PostRender empties the topic again. _totalTopicCount must be set before rendering because
 * PreRender divides by it.
 */
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.DocumentGen;
using GarbeNix.DocumentGen.Renderers;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ComparisonDocumentation
{
    class ComparisonPairDocumentGenerator
    {
        /// <summary>
        /// Created once per generator, with callbacks bound to this instance, so those callbacks
        /// share the counters below.
        /// </summary>
        private readonly StreamRenderer _renderer;

        /// <summary>
        /// Incremented by PreRender for each topic whose Tag holds a pair; it is the numerator of
        /// the progress percentage.
        /// </summary>
        private int _processedTopicCount;

        /// <summary>
        /// Set by Generate from the finished document before Render is called; it is the
        /// denominator of the progress percentage.
        /// </summary>
        private int _totalTopicCount;

        /// <summary>
        /// Holds factories rather than shared instances, so each table cell gets its own
        /// DocumentImage. Lookups are keyed by the property or reference state, and a state missing
        /// here makes the lookup throw KeyNotFoundException.
        /// </summary>
        private readonly Dictionary<PairState, Func<DocumentImage>> _documentImages = new Dictionary<PairState, Func<DocumentImage>>
        {
            {PairState.Equal, () => new DocumentImage(ComparisonImages.Equal16, "DocumentEqual")},
            {PairState.NotEqual, () => new DocumentImage(ComparisonImages.NotEqual16, "DocumentNotEqual")},
            {PairState.LeftOnly, () => new DocumentImage(ComparisonImages.LeftOnly16, "DocumentLeftOnly")},
            {PairState.RightOnly, () => new DocumentImage(ComparisonImages.RightOnly16, "DocumentRightOnly")}
        };

        /// <summary>
        /// Images, by pair state, used to prefix a topic in a document.
        /// </summary>
        private readonly Dictionary<ChildPairState, TopicImage> _topicImages = new Dictionary<ChildPairState, TopicImage>
        {
            {ChildPairState.Equal, new TopicImage(ComparisonImages.Equal32, ComparisonImages.Equal16, "Equal")},
            {ChildPairState.EqualWithNotEqualChildren, new TopicImage(ComparisonImages.EqualWithChildren32, ComparisonImages.EqualWithChildren16, "EqualChild")},
            {ChildPairState.NotEqual, new TopicImage(ComparisonImages.NotEqual32, ComparisonImages.NotEqual16, "NotEqual")},
            {ChildPairState.LeftOnly, new TopicImage(ComparisonImages.LeftOnly32, ComparisonImages.LeftOnly16, "LeftOnly")},
            {ChildPairState.RightOnly, new TopicImage(ComparisonImages.RightOnly32, ComparisonImages.RightOnly16, "RightOnly")}
        };

        /// <summary>
        /// Whatever renderers are passed are wrapped in one StreamRenderer, and this class's
        /// private methods become its topic and finalization hooks.
        /// </summary>
        public ComparisonPairDocumentGenerator(IEnumerable<IRenderer> renderers)
        {
            _renderer = new StreamRenderer(renderers, PreRender, PostRender, PreFinalization);
        }

        /// <summary>
        /// Fires when the total number of topics in the document has been calculated.
        /// </summary>
        public event EventHandler<PageCountEventArgs> TopicCountCalculated;

        /// <summary>
        /// Fires based upon a percentage of completion.
        /// </summary>
        public event EventHandler<ProgressEventArgs> ProgressChanged;

        /// <summary>
        /// Fires just before the document is finalized.
        /// </summary>
        public event EventHandler FinalizationStarting;

        /// <summary>
        /// Fires just before the document is rendered.
        /// </summary>
        public event EventHandler RenderStarting;

        /// <summary>
        /// Generates a document from the specified request.
        /// </summary>
        /// <exception cref="ArgumentNullException">The request parameter is null.</exception>
        public void Generate(ComparisonDocumentRequest request)
        {
            if (request == null)
            {
                throw new ArgumentNullException("request");
            }

            var document = new Document(request.DocumentTitle);
            // The summary topic gets no Tag, so PreRender returns early for it and adds neither
            // sections nor progress.
            var changeDetailsTopic = new Topic(Strings.ComparisonPairDocumentGenerator_Summary, true, true);
            changeDetailsTopic.Add(new Header(Strings.ComparisonPairDocumentGenerator_Change_Detail_Documentation));

            // A two-column table of labels and values that describes both sides of the comparison.
            var table = new Table();
            table.Add(new TableDataRow(new[] { Strings.ComparisonPairDocumentGenerator_Left_side_, request.LeftTitle}));
            table.Add(new TableDataRow(new[] { Strings.ComparisonPairDocumentGenerator_Left_side_source_, request.LeftSource }));
            table.Add(new TableDataRow(new[] { Strings.ComparisonPairDocumentGenerator_Right_side_, request.RightTitle }));
            table.Add(new TableDataRow(new[] { Strings.ComparisonPairDocumentGenerator_Right_side_source_, request.RightSource }));
            // The local date in the current culture's long format, with no time of day.
            table.Add(new TableDataRow(new[] { Strings.ComparisonPairDocumentGenerator_Generated_at_, DateTime.Now.ToLongDateString() }));

            changeDetailsTopic.Add(table);
            document.Add(changeDetailsTopic);

            // The root pair goes in at level 0, directly under the document and after the summary
            // topic.
            GenerateTopic(request.RootPair, 0, document);

            // The count is taken only after the whole tree is built, so it includes every pair
            // topic. PreRender divides by it, so it must be set before Render.
            _totalTopicCount = document.TopicCount();
            TopicCountCalculated.Raise(this, new PageCountEventArgs(_totalTopicCount));
            RenderStarting.Raise(this);
            _renderer.Render(document);
        }

        /// <summary>
        /// Writes a pair's descendants as nested list items, for LeftOnly and RightOnly pairs whose
        /// children get no topics of their own. Only the top call adds the header and, when there
        /// are no children, an explanatory paragraph; deeper calls add nothing for a childless
        /// item. Each pair is enumerated as its own children, so the recursion covers the whole
        /// subtree.
        /// </summary>
        private static void AddChildObjects(ICollection<DocumentObject> topic, ICollection<ICarbonComparisonPair> pair, bool isRootLevel)
        {
            if (isRootLevel)
            {
                topic.Add(new Header(Strings.ComparisonPairDocumentGenerator_Child_objects));

                if (!pair.Any())
                {
                    topic.Add(new Paragraph(Strings.ComparisonPairDocumentGenerator_There_were_no_child_objects_));
                }
            }

            if (pair.Any())
            {
                // Only the outermost list is marked as the collapsible root.
                var list = new List
                {
                    IsCollapsibleRoot = isRootLevel
                };

                topic.Add(list);

                foreach (var child in pair)
                {
                    var item = new ListItem(child.ObjectName);
                    AddChildObjects(item, child, false);
                    list.Add(item);
                }
            }
        }

        /// <summary>
        /// Post-render callback that clears the topic's content and its Tag. After it runs, the
        /// document no longer references the sections added by PreRender or the pair.
        /// </summary>
        private static void PostRender(Topic topic)
        {
            topic.Clear();
            topic.Tag = null;
        }

        /// <summary>
        /// A NotEqual pair whose own state is Equal means only its children differ. Every state
        /// other than LeftOnly, RightOnly and NotEqual maps to Equal.
        /// </summary>
        private static ChildPairState ToChildPairState(ICarbonComparisonPair pair)
        {
            switch (pair.State)
            {
                case PairState.LeftOnly:
                    return ChildPairState.LeftOnly;

                case PairState.RightOnly:
                    return ChildPairState.RightOnly;

                case PairState.NotEqual:
                    return pair.ExclusiveState == PairState.Equal
                        ? ChildPairState.EqualWithNotEqualChildren
                        : ChildPairState.NotEqual;
            }

            return ChildPairState.Equal;
        }

        /// <summary>
        /// Adds a Properties header followed by one of three things: a paragraph when there are no
        /// properties, a paragraph when all are equal, or a table of only the differing ones. For
        /// example, three properties with one NotEqual give a header row plus one data row.
        /// </summary>
        private void AddPropertiesSection(ICollection<DocumentObject> topic, ICarbonComparisonPair pair)
        {
            // Copied into a list so it can be counted and scanned several times without
            // enumerating the source again.
            var properties = new List<ICarbonPropertyComparisonPair>(pair.Properties);
            topic.Add(new Header(Strings.ComparisonPairDocumentGenerator_Properties));

            if (properties.Count == 0)
            {
                topic.Add(new Paragraph(Strings.ComparisonPairDocumentGenerator_There_were_no_properties_to_compare_));
                return;
            }

            if (properties.All(x => x.State == PairState.Equal))
            {
                topic.Add(new Paragraph(Strings.ComparisonPairDocumentGenerator_All_properties_on_this_object_were_equal_));
                return;
            }

            var table = new Table();
            // The third, unlabelled column holds the state image from _documentImages.
            table.Add(new TableHeaderRow(new[]{Strings.ComparisonPairDocumentGenerator_Property_Key, Strings.ComparisonPairDocumentGenerator_Left_Value, string.Empty, Strings.ComparisonPairDocumentGenerator_Right_Value}));

            foreach (var property in properties.Where(x => x.State != PairState.Equal))
            {
                table.Add(
                    new TableDataRow(new[]
                        {
                            new TableDataCell(property.PropertyKey),
                            new TableDataCell(property.LeftProperty != null ? property.LeftProperty.Value : string.Empty),
                            new TableDataCell(_documentImages[property.State]()),
                            new TableDataCell(property.RightProperty != null ? property.RightProperty.Value : string.Empty)
                        }));
            }

            topic.Add(table);
        }

        /// <summary>
        /// Uses the same layout and early exits as AddPropertiesSection, applied to references and
        /// showing paths in place of values.
        /// </summary>
        private void AddReferencesSection(ICollection<DocumentObject> topic, ICarbonComparisonPair pair)
        {
            var references = new List<ICarbonReferenceComparisonPair>(pair.References);
            topic.Add(new Header(Strings.ComparisonPairDocumentGenerator_References));

            if (references.Count == 0)
            {
                topic.Add(new Paragraph(Strings.ComparisonPairDocumentGenerator_There_were_no_references_to_compare_));
                return;
            }

            if (references.All(x => x.State == PairState.Equal))
            {
                topic.Add(new Paragraph(Strings.ComparisonPairDocumentGenerator_All_references_on_this_object_were_equal_));
                return;
            }

            var table = new Table();
            table.Add(new TableHeaderRow(new[] { Strings.ComparisonPairDocumentGenerator_Reference_Key, Strings.ComparisonPairDocumentGenerator_Left_Path, string.Empty, Strings.ComparisonPairDocumentGenerator_Right_Path }));

            foreach (var reference in references.Where(x => x.State != PairState.Equal))
            {
                table.Add(
                    new TableDataRow(new[]
                    {
                        new TableDataCell(reference.ReferenceKey),
                        new TableDataCell(reference.LeftReference != null ? reference.LeftReference.Path : string.Empty),
                        new TableDataCell(_documentImages[reference.State]()),
                        new TableDataCell(reference.RightReference != null ? reference.RightReference.Path : string.Empty)
                    }));
            }

            topic.Add(table);
        }

        /// <summary>
        /// Adds a topic for the pair to parent, then recurses into the children one level deeper.
        /// Topics at levels 0 to 3 pass true as the Topic constructor's second argument, and deeper
        /// ones pass false. Content is added later, in PreRender.
        /// </summary>
        private void GenerateTopic(ICarbonComparisonPair pair, int level, ICollection<DocumentObject> parent)
        {
            var topic = new Topic(pair.ObjectName, level < 4, true)
            {
                TopicImage = _topicImages[ToChildPairState(pair)],
                Tag = pair
            };

            parent.Add(topic);

            // LeftOnly and RightOnly pairs get no child topics; PreRender lists their descendants
            // inside the pair's own topic instead.
            if (pair.State != PairState.LeftOnly && pair.State != PairState.RightOnly)
            {
                foreach (var child in pair)
                {
                    GenerateTopic(child, level + 1, topic);
                }
            }
        }

        /// <summary>
        /// Finalization callback that only forwards to the FinalizationStarting event.
        /// </summary>
        private void PreFinalization()
        {
            FinalizationStarting.Raise(this);
        }

        /// <summary>
        /// Pre-render callback that builds a topic's content from the pair in its Tag. Topics
        /// without a pair, such as the summary, are left unchanged and do not count toward
        /// progress.
        /// </summary>
        private void PreRender(Topic topic)
        {
            var pair = topic.Tag as ICarbonComparisonPair;

            if (pair == null)
            {
                return;
            }

            // One-sided pairs have no child topics, so their descendants appear here as a list.
            if (pair.State == PairState.LeftOnly || pair.State == PairState.RightOnly)
            {
                AddChildObjects(topic, pair, true);
            }

            AddPropertiesSection(topic, pair);
            AddReferencesSection(topic, pair);

            _processedTopicCount++;
            // An integer percentage rounded down: for example, 3 of 8 topics gives 300 / 8 = 37.
            ProgressChanged.Raise(this, new ProgressEventArgs((_processedTopicCount * 100) / _totalTopicCount));
        }

        /// <summary>
        /// Keys for the topic images; unlike PairState, it separates a pair that is equal itself
        /// but has differing children.
        /// </summary>
        private enum ChildPairState
        {
            Equal,

            EqualWithNotEqualChildren,

            NotEqual,

            LeftOnly,

            RightOnly
        }
    }
}
