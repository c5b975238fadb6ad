// Stand-in for the filter descriptors of Telerik.Windows.Data (Telerik UI for WPF): descriptors that build
// LINQ filter expressions over an item (typed properties or dynamic members), combined with And/Or.
using System;
using System.Collections;
using System.ComponentModel;
using System.Dynamic;
using System.Globalization;
using System.Linq.Expressions;
using System.Reflection;

namespace Telerik.Windows.Data
{
    public enum FilterOperator
    {
        IsLessThan,
        IsLessThanOrEqualTo,
        IsEqualTo,
        IsNotEqualTo,
        IsGreaterThanOrEqualTo,
        IsGreaterThan,
        StartsWith,
        EndsWith,
        Contains,
        DoesNotContain,
        IsContainedIn,
        IsNotContainedIn,
        IsNull,
        IsNotNull,
        IsEmpty,
        IsNotEmpty
    }

    public enum FilterCompositionLogicalOperator
    {
        And,
        Or
    }

    public interface IFilterDescriptor : INotifyPropertyChanged
    {
        Expression CreateFilterExpression(Expression instance);
    }

    public interface ICompositeFilterDescriptor : IFilterDescriptor
    {
        FilterCompositionLogicalOperator LogicalOperator { get; set; }
        CompositeFilterDescriptorCollection FilterDescriptors { get; }
    }

    public abstract class FilterDescriptorBase : IFilterDescriptor
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        public Expression CreateFilterExpression(Expression instance)
        {
            return CreateFilterExpressionCore(instance);
        }

        protected abstract Expression CreateFilterExpressionCore(Expression instance);
    }

    /// <summary>One condition: Member Operator Value.</summary>
    public class FilterDescriptor : FilterDescriptorBase
    {
        public static readonly object UnsetValue = new object();

        private string _member;
        private FilterOperator _operator;
        private object _value = UnsetValue;
        private bool _isCaseSensitive;
        private Type _memberType;

        public FilterDescriptor() { }

        public FilterDescriptor(string member, FilterOperator filterOperator, object filterValue)
            : this(member, filterOperator, filterValue, false) { }

        public FilterDescriptor(string member, FilterOperator filterOperator, object filterValue, bool isCaseSensitive)
        {
            _member = member;
            _operator = filterOperator;
            _value = filterValue;
            _isCaseSensitive = isCaseSensitive;
        }

        public string Member { get { return _member; } set { _member = value; OnPropertyChanged("Member"); } }
        public FilterOperator Operator { get { return _operator; } set { _operator = value; OnPropertyChanged("Operator"); } }
        public object Value { get { return _value; } set { _value = value; OnPropertyChanged("Value"); } }
        public bool IsCaseSensitive { get { return _isCaseSensitive; } set { _isCaseSensitive = value; OnPropertyChanged("IsCaseSensitive"); } }

        /// <summary>The type of the member; the value's type (or object) when not set.</summary>
        public Type MemberType
        {
            get { return _memberType ?? (_value != null && _value != UnsetValue ? _value.GetType() : typeof(object)); }
            set { _memberType = value; OnPropertyChanged("MemberType"); }
        }

        protected override Expression CreateFilterExpressionCore(Expression instance)
        {
            var member = Expression.Convert(MemberAccess(instance, Member), typeof(object));
            var method = typeof(FilterDescriptor).GetMethod("Evaluate", BindingFlags.NonPublic | BindingFlags.Static);
            return Expression.Call(method, member, Expression.Constant(Operator),
                Expression.Constant(Value == UnsetValue ? null : Value, typeof(object)), Expression.Constant(IsCaseSensitive));
        }

        private static Expression MemberAccess(Expression instance, string path)
        {
            if (string.IsNullOrEmpty(path)) return instance;
            Expression current = instance;
            foreach (var name in path.Split('.'))
            {
                var property = current.Type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
                if (property != null)
                    current = Expression.Property(current, property);
                else
                    current = Expression.Dynamic(new MemberBinder(name), typeof(object), current);
            }
            return current;
        }

        private sealed class MemberBinder : GetMemberBinder
        {
            public MemberBinder(string name) : base(name, false) { }

            public override DynamicMetaObject FallbackGetMember(DynamicMetaObject target, DynamicMetaObject errorSuggestion)
            {
                if (errorSuggestion != null) return errorSuggestion;
                var property = target.LimitType.GetProperty(Name, BindingFlags.Public | BindingFlags.Instance);
                var restrictions = BindingRestrictions.GetTypeRestriction(target.Expression, target.LimitType);
                if (property != null)
                    return new DynamicMetaObject(Expression.Convert(Expression.Property(Expression.Convert(target.Expression, target.LimitType), property), typeof(object)), restrictions);
                return new DynamicMetaObject(Expression.Throw(Expression.New(typeof(InvalidOperationException).GetConstructor(new[] { typeof(string) }),
                    Expression.Constant(string.Format(CultureInfo.InvariantCulture, "'{0}' has no member '{1}'.", target.LimitType, Name))), typeof(object)), restrictions);
            }
        }

        private static bool Evaluate(object memberValue, FilterOperator op, object value, bool caseSensitive)
        {
            switch (op)
            {
                case FilterOperator.IsNull: return memberValue == null || memberValue is DBNull;
                case FilterOperator.IsNotNull: return !(memberValue == null || memberValue is DBNull);
                case FilterOperator.IsEmpty: return memberValue != null && Convert.ToString(memberValue, CultureInfo.InvariantCulture).Length == 0;
                case FilterOperator.IsNotEmpty: return memberValue == null || Convert.ToString(memberValue, CultureInfo.InvariantCulture).Length != 0;
            }
            var comparison = caseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            string text = memberValue == null ? null : Convert.ToString(memberValue, CultureInfo.InvariantCulture);
            string pattern = value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture);
            switch (op)
            {
                case FilterOperator.StartsWith: return text != null && pattern != null && text.StartsWith(pattern, comparison);
                case FilterOperator.EndsWith: return text != null && pattern != null && text.EndsWith(pattern, comparison);
                case FilterOperator.Contains: return text != null && pattern != null && text.IndexOf(pattern, comparison) >= 0;
                case FilterOperator.DoesNotContain: return text == null || pattern == null || text.IndexOf(pattern, comparison) < 0;
                case FilterOperator.IsContainedIn: return text != null && pattern != null && pattern.IndexOf(text, comparison) >= 0;
                case FilterOperator.IsNotContainedIn: return text == null || pattern == null || pattern.IndexOf(text, comparison) < 0;
            }
            int? order = Compare(memberValue, value, comparison);
            switch (op)
            {
                case FilterOperator.IsEqualTo: return order == 0;
                case FilterOperator.IsNotEqualTo: return order != 0;
                case FilterOperator.IsLessThan: return order < 0;
                case FilterOperator.IsLessThanOrEqualTo: return order <= 0;
                case FilterOperator.IsGreaterThan: return order > 0;
                case FilterOperator.IsGreaterThanOrEqualTo: return order >= 0;
            }
            return false;
        }

        /// <summary>Compares the member's value with the filter value, converting the filter value to the member's type.</summary>
        private static int? Compare(object left, object right, StringComparison comparison)
        {
            if (left == null || left is DBNull) return right == null ? 0 : (int?)null;
            if (right == null) return null;
            if (left is string || right is string && !(left is IComparable))
                return string.Compare(Convert.ToString(left, CultureInfo.InvariantCulture), Convert.ToString(right, CultureInfo.InvariantCulture), comparison);
            object converted = right;
            if (right.GetType() != left.GetType())
            {
                try
                {
                    var converter = TypeDescriptor.GetConverter(left.GetType());
                    converted = right is string && converter.CanConvertFrom(typeof(string))
                        ? converter.ConvertFromInvariantString((string)right)
                        : Convert.ChangeType(right, left.GetType(), CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    return string.Compare(Convert.ToString(left, CultureInfo.InvariantCulture), Convert.ToString(right, CultureInfo.InvariantCulture), comparison);
                }
            }
            var comparable = left as IComparable;
            if (comparable != null) return comparable.CompareTo(converted);
            return Equals(left, converted) ? 0 : (int?)null;
        }
    }

    /// <summary>A group of descriptors joined by And/Or.</summary>
    public class CompositeFilterDescriptor : FilterDescriptorBase, ICompositeFilterDescriptor
    {
        private FilterCompositionLogicalOperator _logicalOperator;
        private readonly CompositeFilterDescriptorCollection _filterDescriptors = new CompositeFilterDescriptorCollection();

        public FilterCompositionLogicalOperator LogicalOperator
        {
            get { return _logicalOperator; }
            set { _logicalOperator = value; OnPropertyChanged("LogicalOperator"); }
        }

        public CompositeFilterDescriptorCollection FilterDescriptors { get { return _filterDescriptors; } }

        protected override Expression CreateFilterExpressionCore(Expression instance)
        {
            return CompositeFilterDescriptorCollection.Combine(_filterDescriptors, LogicalOperator, instance);
        }
    }

    /// <summary>A collection of descriptors joined by its LogicalOperator; it is a filter itself.</summary>
    public class CompositeFilterDescriptorCollection : ObservableItemCollection<IFilterDescriptor>, ICompositeFilterDescriptor
    {
        private FilterCompositionLogicalOperator _logicalOperator;

        public FilterCompositionLogicalOperator LogicalOperator
        {
            get { return _logicalOperator; }
            set { _logicalOperator = value; OnPropertyChanged(new PropertyChangedEventArgs("LogicalOperator")); }
        }

        CompositeFilterDescriptorCollection ICompositeFilterDescriptor.FilterDescriptors { get { return this; } }

        event PropertyChangedEventHandler INotifyPropertyChanged.PropertyChanged
        {
            add { PropertyChanged += value; }
            remove { PropertyChanged -= value; }
        }

        public Expression CreateFilterExpression(Expression instance)
        {
            return Combine(this, LogicalOperator, instance);
        }

        internal static Expression Combine(IEnumerable descriptors, FilterCompositionLogicalOperator op, Expression instance)
        {
            Expression result = null;
            foreach (IFilterDescriptor descriptor in descriptors)
            {
                var expression = descriptor.CreateFilterExpression(instance);
                if (expression.Type != typeof(bool)) expression = Expression.Convert(expression, typeof(bool));
                result = result == null ? expression
                    : op == FilterCompositionLogicalOperator.And ? Expression.AndAlso(result, expression) : Expression.OrElse(result, expression);
            }
            return result ?? Expression.Constant(true);
        }
    }
}
