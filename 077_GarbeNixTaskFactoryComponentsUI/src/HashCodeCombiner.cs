/*
 * Computes a 32-bit hash of a string by XOR-ing each UTF-16 character into the running value and
 * then multiplying by a fixed prime.
 */
using System;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Xml.Serialization;
using System.Runtime.CompilerServices;

internal sealed class HashCodeCombiner
{
    internal static uint ComputeStringHash(String s)
    {
        uint hash = 0;

        uint originalHash = 2166136261;

        // A null string yields 0, while an empty string yields the starting value 2166136261.
        if (s != null)
        {
            hash = originalHash;
            for (int i = 0; i < s.Length; i++)
            {
                // The multiplication wraps modulo 2^32 in the default unchecked context.
                hash = (s[i] ^ hash) * 16777619;
            }
        }
        return hash;
    }
}
