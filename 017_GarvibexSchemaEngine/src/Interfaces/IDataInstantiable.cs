namespace Garvibex.SchemaEngine.Interfaces
{
    using System.Data;

    /// <summary>
    /// Provides a way to create an object using data contained in a <see cref="IDataReader" /> object.
    /// </summary>
    public interface IDataInstantiable
    {
        /// <summary>
        /// Attempts to instantiate the object using data contained in a <see cref="IDataReader" /> object.
        /// </summary>
        /// <param name="dataReader">The data reader from which to obtain the object data.</param>
        bool FromDataReader(IDataReader dataReader);
    }
}
