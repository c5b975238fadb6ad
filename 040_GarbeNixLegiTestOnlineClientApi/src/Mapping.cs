/*
 * Converts between the host-integration models and the online client API request and response
 * models, with a single AutoMapper profile holding every type pair. The constructor registers the
 * pairs, a lazily built configuration is checked once, and each static Map method runs one
 * conversion through a fresh mapper. Members that cannot be mapped by name are either renamed with
 * the Map helper or ignored and then filled by hand after the AutoMapper call, as with the parent
 * identifiers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

using AutoMapper;

using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.Online.ClientApi.Models;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    internal class Mapping : Profile
    {
        public Mapping()
        {
            // The ignored ParentUniqueId is set afterwards in MapToObject, and Id is left at its
            // default. In each Map call the first lambda reads the source and the second names the
            // destination member.
            this.CreateMap<TestObjectExtendedResponseModel, TestObjectModel>()
                .Ignore(x => x.Id)
                .Map(x => x.Name, x => x.TestObjectName)
                .Map(x => x.ObjectType, x => x.TestObjectType)
                .Map(x => x.UniqueId, x => x.TestObjectUniqueId)
                .Ignore(x => x.ParentUniqueId)
                .Map(x => x.StepType, x => x.TestStepType);

            this.CreateMap<TestObjectRunModel, TestObjectRunRequestModel>();
            this.CreateMap<TestObjectCoveredItemModel, TestObjectCoveredItemRequestModel>();

            // ParentId is ignored here and copied in Map(TestObjectModel) only when ParentUniqueId
            // has a value. The object's unique id becomes the request's Id.
            this.CreateMap<TestObjectModel, TestObjectRequestModel>()
                .Ignore(x => x.ParentId)
                .Map(x => x.TestObjectUniqueId, x => x.Id)
                .Map(x => x.TestObjectName, x => x.Name)
                .Map(x => x.TestObjectType, x => x.ObjectType)
                .Map(x => x.TestStepType, x => x.StepType);

            this.CreateMap<TestAnnotationModel, TestObjectRunAnnotationRequestModel>()
                .Map(x => x.AnnotationContent, x => x.Message)
                .Map(x => x.AnnotationTypeName, x => x.MessageTypeName)
                .Map(x => x.AnnotationTypeDescription, x => x.MessageTypeDescription);

            this.CreateMap<TestExceptionModel, TestExceptionRequestModel>();

            this.CreateMap<TestAssertModel, TestObjectRunAssertRequestModel>()
                .Map(x => x.AssertName, x => x.Name);

            this.CreateMap<TestKeyValuePairModel, KeyValuePairRequestModel>();

            this.CreateMap<AssemblyItemModel, AssemblySetItemRequestModel>();

            this.CreateMap<AssertResponseModel, TestAssertModel>()
                .Map(x => x.Name, x => x.AssertName);

            this.CreateMap<AnnotationTypeResponseModel, TestAnnotationTypeModel>();

            // The five ignored members stay at their defaults after mapping. TestObject is a new
            // model carrying only the run's name and unique id.
            this.CreateMap<TestObjectRunExtendedResponseModel, TestObjectTreeItemModel>()
                .Ignore(x => x.Status)
                .Ignore(x => x.HasChildren)
                .Ignore(x => x.ContainsAssert)
                .Ignore(x => x.IsAssert)
                .Ignore(x => x.TestObjectType)
                .ForMember(
                    x => x.TestObject,
                    opt => opt.MapFrom(
                                src => new TestObjectModel
                                {
                                    TestObjectName = src.TestObjectName,
                                    TestObjectUniqueId = src.TestObjectUniqueId
                                }));
        }

        /// <summary>
        /// AddProfile&lt;Mapping&gt; creates a Mapping instance, so the constructor's CreateMap
        /// calls run here.
        /// </summary>
        private static MapperConfiguration Initialize()
        {
            var configuration =
                new MapperConfiguration(
                    cfg => { cfg.AddProfile<Mapping>(); });

            // Throws if any destination member is neither mapped by name, renamed nor ignored. The
            // Ignore calls above exist so that this check passes.
            configuration.AssertConfigurationIsValid();

            return configuration;
        }

        /// <summary>
        /// Lazy builds and validates the configuration only once, on first use, with thread-safe
        /// initialization by default. A validation failure therefore surfaces at the first Map
        /// call.
        /// </summary>
        private static readonly Lazy<MapperConfiguration> Singleton
            = new Lazy<MapperConfiguration>(Initialize);

        private static IMapper Mapper
        {
            get
            {
                // Each access creates a new mapper from the shared configuration. Nothing
                // mapper-specific is kept between calls.
                return Singleton.Value.CreateMapper();
            }
        }

        /// <summary>
        /// A null source fails, because source.ParentId is read after mapping. For example,
        /// ParentId 42 gives ParentUniqueId 42, and a null ParentId leaves ParentUniqueId at its
        /// default.
        /// </summary>
        public static TestObjectModel MapToObject(TestObjectExtendedResponseModel source)
        {
            var result = Mapper.Map<TestObjectExtendedResponseModel, TestObjectModel>(source);

            if (source.ParentId != null)
                result.ParentUniqueId = source.ParentId.Value;

            return result;
        }

        public static TestObjectRunRequestModel Map(TestObjectRunModel source)
        {
            return Mapper.Map<TestObjectRunModel, TestObjectRunRequestModel>(source);
        }

        public static TestObjectRequestModel Map(TestObjectModel source)
        {
            var result = Mapper.Map<TestObjectModel, TestObjectRequestModel>(source);

            // This is the reverse of the parent handling in MapToObject. A null ParentUniqueId
            // leaves ParentId unset.
            if (source.ParentUniqueId != null)
                result.ParentId = source.ParentUniqueId.Value;

            return result;
        }

        public static TestObjectRunAnnotationRequestModel Map(TestAnnotationModel source)
        {
            return Mapper.Map<TestAnnotationModel, TestObjectRunAnnotationRequestModel>(source);
        }

        /// <summary>
        /// Built by hand without AutoMapper. The status always starts as Unknown, whatever the
        /// response contains.
        /// </summary>
        public static TestObjectRecordModel Map(TestObjectRunsPostResponseModel source)
        {
            return new TestObjectRecordModel(source.RunId, source.ObjectId, Contracts.Core.TestObjectStatus.Unknown);
        }

        public static TestExceptionRequestModel Map(TestExceptionModel source)
        {
            return Mapper.Map<TestExceptionModel, TestExceptionRequestModel>(source);
        }

        public static TestObjectRunAssertRequestModel Map(TestAssertModel source)
        {
            return Mapper.Map<TestAssertModel, TestObjectRunAssertRequestModel>(source);
        }

        /// <summary>
        /// The list is built eagerly, so an empty input gives an empty list and a null input throws
        /// from Select.
        /// </summary>
        public static IList<KeyValuePairRequestModel> Map(IEnumerable<TestKeyValuePairModel> source)
        {
            return source.Select(x => Mapper.Map<TestKeyValuePairModel, KeyValuePairRequestModel>(x)).ToList();
        }

        public static AssemblySetItemRequestModel Map(AssemblyItemModel source)
        {
            return Mapper.Map<AssemblyItemModel, AssemblySetItemRequestModel>(source);
        }

        public static TestAssertModel Map(AssertResponseModel source)
        {
            return Mapper.Map<AssertResponseModel, TestAssertModel>(source);
        }

        public static TestAnnotationTypeModel Map(AnnotationTypeResponseModel source)
        {
            return Mapper.Map<AnnotationTypeResponseModel, TestAnnotationTypeModel>(source);
        }

        public static TestObjectTreeItemModel MapToTree(TestObjectRunExtendedResponseModel source)
        {
            return Mapper.Map<TestObjectRunExtendedResponseModel, TestObjectTreeItemModel>(source);
        }
    }
}
