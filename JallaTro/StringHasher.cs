/// <summary>
/// Computes a 32-bit FNV-1a hash over a string's UTF-16 chars, returning 0 for null input.
/// </summary>
internal sealed class StringHasher
{
    internal static uint Fnv1aHash(string text)
    {
        uint hash = 0u;
        if (text != null)
        {
            hash = 2166136261u;
            for (int index = 0; index < text.Length; index++)
            {
                // Each whole char is XORed in, and the product wraps modulo 2^32.
                hash = (text[index] ^ hash) * 16777619u;
            }
        }
        return hash;
    }
}
