using System;

namespace nsoftware.core
{
/// <summary>
/// Inflater for raw deflate data (RFC 1951). Compressed input is handed over
/// with a(byte[], int, int) in pieces of any size; b(byte[], int, int) returns
/// as much inflated data as the input allows; e() tells how many input bytes it
/// can still work on. The bits come through ibp41jf, the output through the
/// 32 KB window ibp41hc.
/// </summary>
internal class ibp41f9
{
    private const int ModeHeader = 0;
    private const int ModeStored = 1;
    private const int ModeCodes = 2;
    private const int ModeDone = 3;
    private const int MaxMatch = 258;

    private static readonly int[] LengthBase = {
        3, 4, 5, 6, 7, 8, 9, 10, 11, 13, 15, 17, 19, 23, 27, 31,
        35, 43, 51, 59, 67, 83, 99, 115, 131, 163, 195, 227, 258 };
    private static readonly int[] LengthExtra = {
        0, 0, 0, 0, 0, 0, 0, 0, 1, 1, 1, 1, 2, 2, 2, 2,
        3, 3, 3, 3, 4, 4, 4, 4, 5, 5, 5, 5, 0 };
    private static readonly int[] DistanceBase = {
        1, 2, 3, 4, 5, 7, 9, 13, 17, 25, 33, 49, 65, 97, 129, 193,
        257, 385, 513, 769, 1025, 1537, 2049, 3073, 4097, 6145,
        8193, 12289, 16385, 24577 };
    private static readonly int[] DistanceExtra = {
        0, 0, 0, 0, 1, 1, 2, 2, 3, 3, 4, 4, 5, 5, 6, 6,
        7, 7, 8, 8, 9, 9, 10, 10, 11, 11, 12, 12, 13, 13 };
    private static readonly int[] CodeLengthOrder = {
        16, 17, 18, 0, 8, 7, 9, 6, 10, 5, 11, 4, 12, 3, 13, 2, 14, 1, 15 };

    private static HuffmanCode fixedLiterals;
    private static HuffmanCode fixedDistances;

    private ibp41jf input = new ibp41jf();
    private ibp41hc window = new ibp41hc();
    private int mode = ModeHeader;
    private bool lastBlock = false;
    private bool needingInput = true;
    private int storedRemaining = 0;
    private HuffmanCode literals;
    private HuffmanCode distances;

    // Thrown inside a decoding step when the input ends before the step does.
    private class NeedInput : Exception
    {
    }

    private class HuffmanCode
    {
        internal short[] counts = new short[16];
        internal short[] symbols;

        internal HuffmanCode(int[] lengths, int offset, int count)
        {
            symbols = new short[count];
            for (int i = 0; i < count; i++)
            {
                counts[lengths[offset + i]]++;
            }
            int left = 1;
            for (int len = 1; len < 16; len++)
            {
                left <<= 1;
                left -= counts[len];
                if (left < 0)
                {
                    throw new LibraryException(127, "Invalid Huffman code lengths in compressed data.");
                }
            }
            short[] offsets = new short[16];
            for (int len = 1; len < 15; len++)
            {
                offsets[len + 1] = (short)(offsets[len] + counts[len]);
            }
            for (int i = 0; i < count; i++)
            {
                int len = lengths[offset + i];
                if (len != 0)
                {
                    symbols[offsets[len]++] = (short)i;
                }
            }
            counts[0] = 0;
        }
    }

    static ibp41f9()
    {
        int[] lengths = new int[288];
        for (int i = 0; i < 144; i++) lengths[i] = 8;
        for (int i = 144; i < 256; i++) lengths[i] = 9;
        for (int i = 256; i < 280; i++) lengths[i] = 7;
        for (int i = 280; i < 288; i++) lengths[i] = 8;
        fixedLiterals = new HuffmanCode(lengths, 0, 288);
        for (int i = 0; i < 30; i++) lengths[i] = 5;
        fixedDistances = new HuffmanCode(lengths, 0, 30);
    }

    public ibp41f9()
    {
    }

    /// <summary>Hands over the next piece of compressed input.</summary>
    public void a(byte[] data, int offset, int count)
    {
        input.SetInput(data, offset, count);
        needingInput = false;
    }

    /// <summary>Inflates into the buffer; returns the number of bytes written.</summary>
    public int b(byte[] buffer, int offset, int count)
    {
        int total = 0;
        while (true)
        {
            if (count > 0 && window.a() > 0)
            {
                int copied = window.a(buffer, offset, count);
                offset += copied;
                count -= copied;
                total += copied;
            }
            if (count == 0)
            {
                break;
            }
            if (!Decode() && window.a() == 0)
            {
                break;
            }
        }
        return total;
    }

    /// <summary>How much is left to do: inflated bytes not yet taken, and input bytes it can still work on.</summary>
    public int e()
    {
        return window.a() + ((mode == ModeDone || needingInput) ? 0 : input.d());
    }

    internal bool IsFinished()
    {
        return mode == ModeDone && window.a() == 0;
    }

    internal bool IsNeedingInput()
    {
        return needingInput && mode != ModeDone;
    }

    /// <summary>Copies input bytes that follow the end of the compressed data.</summary>
    internal int CopyRemainingInput(byte[] buffer, int offset, int count)
    {
        return input.b(buffer, offset, count);
    }

    private bool Decode()
    {
        switch (mode)
        {
            case ModeHeader:
                return DecodeHeader();
            case ModeStored:
                return CopyStored();
            case ModeCodes:
                return DecodeCodes();
            default:
                return false;
        }
    }

    private int Need(int count)
    {
        if (count == 0)
        {
            return 0;
        }
        int value = input.PeekBits(count);
        if (value < 0)
        {
            throw new NeedInput();
        }
        input.DropBits(count);
        return value;
    }

    private bool DecodeHeader()
    {
        if (lastBlock)
        {
            input.SkipToByteBoundary();
            mode = ModeDone;
            return false;
        }
        input.Mark();
        try
        {
            int header = Need(3);
            switch (header >> 1)
            {
                case 0:
                    input.SkipToByteBoundary();
                    int length = Need(16);
                    int complement = Need(16);
                    if (length != (~complement & 0xffff))
                    {
                        throw new LibraryException(127, "Invalid stored block length in compressed data.");
                    }
                    storedRemaining = length;
                    mode = ModeStored;
                    break;
                case 1:
                    literals = fixedLiterals;
                    distances = fixedDistances;
                    mode = ModeCodes;
                    break;
                case 2:
                    ReadDynamicCodes();
                    mode = ModeCodes;
                    break;
                default:
                    throw new LibraryException(127, "Invalid block type in compressed data.");
            }
            lastBlock = (header & 1) != 0;
            return true;
        }
        catch (NeedInput)
        {
            input.Reset();
            needingInput = true;
            return false;
        }
    }

    private void ReadDynamicCodes()
    {
        int literalCount = Need(5) + 257;
        int distanceCount = Need(5) + 1;
        int codeCount = Need(4) + 4;
        if (literalCount > 286 || distanceCount > 30)
        {
            throw new LibraryException(127, "Invalid code counts in compressed data.");
        }
        int[] lengths = new int[320];
        for (int i = 0; i < codeCount; i++)
        {
            lengths[CodeLengthOrder[i]] = Need(3);
        }
        HuffmanCode lengthCode = new HuffmanCode(lengths, 0, 19);
        int index = 0;
        int total = literalCount + distanceCount;
        Array.Clear(lengths, 0, lengths.Length);
        while (index < total)
        {
            int symbol = DecodeSymbol(lengthCode);
            if (symbol < 16)
            {
                lengths[index++] = symbol;
                continue;
            }
            int value = 0;
            int repeat;
            if (symbol == 16)
            {
                if (index == 0)
                {
                    throw new LibraryException(127, "Invalid repeat in compressed data.");
                }
                value = lengths[index - 1];
                repeat = 3 + Need(2);
            }
            else if (symbol == 17)
            {
                repeat = 3 + Need(3);
            }
            else
            {
                repeat = 11 + Need(7);
            }
            if (index + repeat > total)
            {
                throw new LibraryException(127, "Invalid repeat in compressed data.");
            }
            while (repeat-- > 0)
            {
                lengths[index++] = value;
            }
        }
        if (lengths[256] == 0)
        {
            throw new LibraryException(127, "Missing end of block code in compressed data.");
        }
        literals = new HuffmanCode(lengths, 0, literalCount);
        distances = new HuffmanCode(lengths, literalCount, distanceCount);
    }

    private int DecodeSymbol(HuffmanCode code)
    {
        int value = 0;
        int first = 0;
        int index = 0;
        for (int len = 1; len < 16; len++)
        {
            int bits = input.PeekBits(len);
            if (bits < 0)
            {
                throw new NeedInput();
            }
            value |= (bits >> (len - 1)) & 1;
            int count = code.counts[len];
            if (value - first < count)
            {
                input.DropBits(len);
                return code.symbols[index + value - first];
            }
            index += count;
            first += count;
            first <<= 1;
            value <<= 1;
        }
        throw new LibraryException(127, "Invalid Huffman code in compressed data.");
    }

    private bool CopyStored()
    {
        if (storedRemaining == 0)
        {
            mode = ModeHeader;
            return true;
        }
        int copied = window.a(input, Math.Min(storedRemaining, window.b()));
        storedRemaining -= copied;
        if (storedRemaining == 0)
        {
            mode = ModeHeader;
        }
        else if (input.d() == 0)
        {
            needingInput = true;
        }
        return copied > 0;
    }

    private bool DecodeCodes()
    {
        bool progress = false;
        while (window.b() >= MaxMatch)
        {
            input.Mark();
            try
            {
                int symbol = DecodeSymbol(literals);
                if (symbol < 256)
                {
                    window.a(symbol);
                    progress = true;
                    continue;
                }
                if (symbol == 256)
                {
                    mode = ModeHeader;
                    return true;
                }
                symbol -= 257;
                if (symbol >= 29)
                {
                    throw new LibraryException(127, "Invalid length code in compressed data.");
                }
                int length = LengthBase[symbol] + Need(LengthExtra[symbol]);
                int distanceSymbol = DecodeSymbol(distances);
                if (distanceSymbol >= 30)
                {
                    throw new LibraryException(127, "Invalid distance code in compressed data.");
                }
                int distance = DistanceBase[distanceSymbol] + Need(DistanceExtra[distanceSymbol]);
                window.a(length, distance);
                progress = true;
            }
            catch (NeedInput)
            {
                input.Reset();
                needingInput = true;
                return progress;
            }
        }
        return progress;
    }
}
}
