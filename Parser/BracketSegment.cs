partial class BracketSegment: Node
{
    private Document _doc;
    private int _objNum;
    private int _genNum;
    private int _arrayLen;
    private int _endOffset;      // the offset of the first non-blank byte after the array
    private int _arrayEndOffset;

    private Node[] _elements = new Node[4];

    /// <summary>
    /// Scans the buffer from the '[' at offset to the closing ']' by stepping over whole elements,
    /// so any nested brackets are consumed by SkipElement rather than matched here.
    /// </summary>
    internal BracketSegment(Document doc, byte[] buffer, int offset)
        : base(buffer)
    {
        _doc = doc;
        _objNum = offset;

        int off = offset;
        ++off; // skip the '['
        // jump the blank
        off = SkipBlank(off);

        // Counts the '[' plus the blanks after it; e.g. offset 10 with one blank gives off 12 and
        // _arrayLen 2.
        _arrayLen = off - offset;

        // find the matched "]"
        while (off < buffer.Length && buffer[off] != (byte)']')  // ending of an array
        {
            // jump the next element
            int next = SkipElement(off);
            // Stops when SkipElement makes no progress, so the loop cannot spin forever.
            if (next <= off)
                break;
            off = next;
        }
        // Reached at the end of the buffer, or when an element stalled on a byte that is not ']'.
        if (off >= buffer.Length || buffer[off] != (byte)']')
            throw new System.FormatException("Array is not terminated by ']'.");
        _arrayEndOffset = off;

        // Steps past the ']' before looking for the next non-blank byte.
        off++;

        _endOffset = SkipToNonBlank(off);
    }

    internal Node this[int index]
    {
        get
        {
            return _elements[index];
        }
    }

    internal int GenerationNumber
    {
        get 
        {
            return _genNum;
        }
    }

    /// <summary>
    /// Returns the buffer offset of the '[' recorded by the constructor.
    /// </summary>
    internal override int ObjectNumber
    {
        get 
        {
            return _objNum;
        }
    }

    internal override int EndingPosition
    {
        get 
        {
            return _endOffset;
        }
    }

    internal Node[] Objects
    {
        get { return _elements; }
    }
}
