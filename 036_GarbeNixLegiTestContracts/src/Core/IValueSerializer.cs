/*
 * Declares a converter between objects of one type and byte arrays.
 */
using System;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface IValueSerializer
	{
		Type ObjectType { get; }

		byte[] Serialize(object value);
		object Deserialize(byte[] data);
	}
}
