internal partial struct Concatenator
{
    /// <summary>
    /// SpecialName marks this method for special treatment by compilers and tools.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public static void Concatenate(int d)
    {
        // Forwards d unchanged to Concat.
        Concat(d);
    }
}
