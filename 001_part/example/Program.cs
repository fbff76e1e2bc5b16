// Concatenates the integers given on the command line, in order, and prints the text.
foreach (var arg in args)
{
    Concatenator.Concatenate(int.Parse(arg));
}
System.Console.WriteLine(Concatenator.Concatenated);
