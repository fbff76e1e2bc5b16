/*
 * Checks that successive Concatenate calls append each integer's text, minus sign included, in
 * call order.
 */
using Xunit;

public class ConcatenatorTests
{
    [Fact]
    public void ConcatenateAppendsEachNumberInOrder()
    {
        // Concatenated is shared static state, so it is cleared first; earlier text would break
        // the expected "123-4".
        Concatenator.Concatenated = "";
        Concatenator.Concatenate(1);
        Concatenator.Concatenate(23);
        Concatenator.Concatenate(-4);
        Assert.Equal("123-4", Concatenator.Concatenated);
    }
}
