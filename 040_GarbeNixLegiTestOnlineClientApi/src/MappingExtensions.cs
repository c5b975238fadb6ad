/*
 * Adds chainable shorthands for AutoMapper member configuration that the Mapping profile uses to
 * rename or skip destination members.
 */
using System;
using System.Linq.Expressions;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    using AutoMapper;

    internal static class MappingExtensions
    {
        /// <summary>
        /// The first lambda selects the source value and the second the destination member, the
        /// reverse of ForMember's argument order. The same expression is returned for chaining.
        /// </summary>
        public static IMappingExpression<TSource, TDestination>
            Map<TSource, TDestination>(
            this IMappingExpression<TSource, TDestination> map,
            Expression<Func<TSource, object>> source,
            Expression<Func<TDestination, object>> destination)
        {
            map.ForMember(destination, opt => opt.MapFrom(source));

            return map;
        }

        /// <summary>
        /// Marks a destination member as deliberately unmapped, so the configuration validation
        /// does not reject it.
        /// </summary>
        public static IMappingExpression<TSource, TDestination> Ignore<TSource, TDestination>(
            this IMappingExpression<TSource, TDestination> map, Expression<Func<TDestination, object>> selector)
        {
            map.ForMember(selector, config => config.Ignore());

            return map;
        }
    }
}
