/// <summary>
/// Holds static native pointers and exposes two through read-only properties; the private
/// constructor means the class is never instantiated.
/// </summary>
internal class NativeStatics
{
    internal static unsafe void* FirstPointer
    {
        get
        {
            return NativeStatics.firstPointer;
        }
    }
    
    internal static unsafe void* SecondPointer
    {
        get
        {
            return NativeStatics.secondPointer;
        }
    }

    private static unsafe void* tablePointer;
    private static unsafe void* firstPointer;
    private static unsafe void* secondPointer;

    private NativeStatics()
    {
    }
}
