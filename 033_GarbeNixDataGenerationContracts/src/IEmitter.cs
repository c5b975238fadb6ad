/*
 * Value sources in untyped form and in a covariant typed form.
 */
namespace GarbeNix.DataGeneration.Contracts
{
    public interface IEmitter
    {
        object GenerateValue();
    }

    public interface IEmitter<out T> : IEmitter
    {
        T Generate();
    }
}
