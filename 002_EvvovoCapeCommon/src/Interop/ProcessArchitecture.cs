namespace Evvovo.Cape.Common.Interop
{
    /// <summary>
    /// Auto leaves the bitness choice open, unlike X86 and X64.
    /// </summary>
    public enum ProcessArchitecture
    {
        Auto,
        X86,
        X64
    } // enum ProcessArchitecture
} // namespace Evvovo.Cape.Common.Interop
