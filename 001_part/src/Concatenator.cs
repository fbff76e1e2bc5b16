internal partial struct Concatenator
{
    [System.Runtime.CompilerServices.SpecialName]
    public static void Concatenate(int d)
    {
        // Appends d to the shared static Concatenated text, which grows across calls.
        Concat(d);
    }

    /// <summary>
    /// The text concatenated so far.
    /// </summary>
    public static string Concatenated = "";

    static void Concat(int d)
    {
        // Invariant culture fixes the digits and sign, so 7 then -5 yields "7-5".
        Concatenated += d.ToString(System.Globalization.CultureInfo.InvariantCulture);
    }
}
