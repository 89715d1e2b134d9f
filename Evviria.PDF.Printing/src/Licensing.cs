namespace Evviria.PDF.Printing
{
    /// <summary>
    /// The library's licence check. No key is issued for this build, so every key is refused;
    /// nothing in the library is gated by it.
    /// </summary>
    internal static class Licensing
    {
        internal static bool AddLicense(string licenseKey)
        {
            return false;
        }
    }
}
