namespace nsoftware.core
{
/// <summary>CRC-32 (polynomial 0xEDB88320) of the zip and gzip formats.</summary>
internal static class ibp41d6
{
    private static readonly uint[] table = CreateTable();

    private static uint[] CreateTable()
    {
        uint[] result = new uint[256];
        for (uint n = 0; n < 256; n++)
        {
            uint c = n;
            for (int k = 0; k < 8; k++)
            {
                c = ((c & 1) != 0) ? (0xEDB88320u ^ (c >> 1)) : (c >> 1);
            }
            result[n] = c;
        }
        return result;
    }

    /// <summary>Updates a running CRC register with one byte (no pre- or post-inversion).</summary>
    public static uint a(uint crc, byte value)
    {
        return table[(crc ^ value) & 0xff] ^ (crc >> 8);
    }
}
}
