/*
 * Provides a filter condition that tests one named member of an object against a regular
 * expression. CreateFilterExpression reads the member through a dynamic member access bound by
 * CustomGetMemberBinder. That access works on ordinary objects with a public property of that name
 * and on dynamic objects that resolve the name themselves. The value is then passed, together with
 * the constant pattern, to RegexIsMatch. The resulting expression is meant to be placed in a
 * lambda and compiled, as FilterDescriptorExtensions.GetFilter does.
 */
namespace GarbeNix.TaskFactory.CompositeFilterExtensions
{
    using System;
    using System.ComponentModel;
    using System.Dynamic;
    using System.Linq.Expressions;
    using System.Reflection;
    using System.Text.RegularExpressions;

    using Telerik.Windows.Data;

    public class RegexFilterDescriptor : IFilterDescriptor, INotifyPropertyChanged
    {
        /// <summary>
        /// The name of the member that is read from the filtered object.
        /// </summary>
        readonly String _objectName;

        /// <summary>
        /// The regular expression pattern, used exactly as given.
        /// </summary>
        readonly String _expression;

        public RegexFilterDescriptor(String objectName, String expression)
        {
            _objectName = objectName;
            _expression = expression;
        }

        /// <summary>
        /// Returns the MethodInfo of the method called in the lambda body, which gives a
        /// compile-checked handle to a private static method; any other body, such as a property
        /// access, throws ArgumentException.
        /// </summary>
        public static MethodInfo GetMethodInfo(Expression<Action> expression)
        {
            var methodExpression = expression.Body as MethodCallExpression;
            if (methodExpression != null)
            {
                return methodExpression.Method;
            }
            throw new ArgumentException(@"Expression is not a method", "expression");
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(PropertyChangedEventArgs args)
        {
            // Copying the handler first means an unsubscribe between the null check and the call
            // cannot turn it into null.
            var handler = PropertyChanged;
            if (handler != null) handler(this, args);
        }

        protected void OnPropertyChanged(String propertyName)
        {
            OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        public Expression CreateFilterExpression(Expression instance)
        {
            // The null arguments are never evaluated; the lambda only identifies RegexIsMatch.
            var method = GetMethodInfo(() => RegexIsMatch(null, null));
            var property = GetProperty(instance, _objectName);
            return Expression.Call(method, property, Expression.Constant((_expression)));
        }

        static Boolean RegexIsMatch(Object input, Object pattern)
        {
            // Both arguments go through Convert.ToString, so a null member value becomes an empty
            // string and numbers are matched by their text. IsMatch is unanchored, so the pattern
            // 'ab' matches 'xaby' unless ^ or $ are used.
            return Regex.IsMatch(Convert.ToString(input), Convert.ToString(pattern));
        }

        static Expression GetProperty(Expression expression, String name)
        {
            var binder = new CustomGetMemberBinder(name);
            // The dynamic node returns Object, which fits RegexIsMatch's first parameter without a
            // further conversion.
            return Expression.Dynamic(binder, typeof(Object), expression);
        }


        class CustomGetMemberBinder : GetMemberBinder
        {
            static readonly String _propertyPathNotFound = "Property path is not valid. '{0}' does not have a public property named '{1}'.";

            public CustomGetMemberBinder(String name) : base(name, false)
            {
            }

            /// <summary>
            /// When error is null, the binder resolves the member itself as a public instance
            /// property of the runtime type. A non-null error is a suggestion from the target, such
            /// as a DynamicObject's TryGetMember call, and it is passed through unchanged.
            /// </summary>
            public override DynamicMetaObject FallbackGetMember(DynamicMetaObject target, DynamicMetaObject error)
            {
                switch (error == null)
                {
                    case true:
                        var propertyInfo = target.LimitType.GetProperty(Name, BindingFlags.Public | BindingFlags.Instance);
                        if (propertyInfo != null)
                        {
                            // The target is cast to its runtime type so the property can be read,
                            // and the result is converted to Object. The type restriction lets
                            // this rule be reused only for targets of that same type.
                            return new DynamicMetaObject(
                                Expression.Convert(Expression.Property(Expression.Convert(target.Expression, target.LimitType), propertyInfo), ReturnType),
                                BindingRestrictions.GetTypeRestriction(target.Expression, target.LimitType));
                        }
                        // An unknown member does not fail when the call is bound; the returned
                        // expression throws InvalidOperationException when the filter runs.
                        return GetDynamicMetaObjectToThrowInvalidOperationException(String.Format(_propertyPathNotFound, target, Name), ReturnType);
                    default:
                        return error;
                }


            }

            public static DynamicMetaObject GetDynamicMetaObjectToThrowInvalidOperationException(String exceptionMessage, Type returnType)
            {
                // Expression.Throw gets the return type so that the node can stand where a value
                // is expected.
                return new DynamicMetaObject(
                    Expression.Throw(
                        Expression.New(
                            typeof(InvalidOperationException).GetConstructor(new[] { typeof(String) }),
                            new[] { Expression.Constant(exceptionMessage) }),
                        returnType),
                    BindingRestrictions.Empty);
            }
        }
    }
}
