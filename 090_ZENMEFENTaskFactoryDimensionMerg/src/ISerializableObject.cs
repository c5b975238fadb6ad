/*
 * Contract for types that encode their state to a string and decode it back.
 */
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
	public interface ISerializableObject
	{
		string EncodeToString();
		void DecodeFromString( string encodedSerializableObject );
	}
}
