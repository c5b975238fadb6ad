namespace GarbeNix.Common.Parameterization
{
    /// <summary>A named value that a parameter set supplies in place of a setting.</summary>
    public interface IParameter
    {
        string Name { get; }

        string Value { get; }
    }
}
