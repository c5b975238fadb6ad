// Stands in for the ByteArray helper of the SSISUtility code that the Hash transform imports
// (namespace ZENMEFEN.TaskFactory.DimensionMerge.SSISUtility, declared in no part): the members it calls.
using System;
using System.Text;

namespace ZENMEFEN.TaskFactory.DimensionMerge.SSISUtility
{
    /// <summary>
    /// Appends bytes to a growable byte array whose used length is tracked separately.
    /// </summary>
    internal static class ByteArray
    {
        public static void Append(ref byte[] array, ref int count, string value, Encoding encoding)
        {
            Append(ref array, ref count, encoding.GetBytes(value ?? string.Empty));
        }

        public static void Append(ref byte[] array, ref int count, byte[] value)
        {
            if (array == null)
            {
                array = new byte[Math.Max(value.Length, 256)];
            }

            if (count + value.Length > array.Length)
            {
                Array.Resize(ref array, Math.Max(array.Length * 2, count + value.Length));
            }

            Buffer.BlockCopy(value, 0, array, count, value.Length);
            count += value.Length;
        }
    }
}
