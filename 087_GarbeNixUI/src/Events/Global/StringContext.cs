/*
 * Abstract startup context holding one string, exposed both as Value and, typed as object, through
 * Context.
 */
namespace GarbeNix.UI.Events.Global
{
    public abstract class StringContext : IStartupContext
    {
        protected StringContext(string value)
        {
            this.Value = value;
        }

        public object Context
        {
            get { return this.Value; }
        }

        public string Value { get; private set; }
    }
}
