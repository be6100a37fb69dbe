// Prints how StringCommon_old splits the two strings given on the command line.
using System;
using InformationLib.Strings;

if (args.Length != 2)
{
    Console.Error.WriteLine("usage: dotnet run --project 002_InformationLibStrings/example -- STRING_A STRING_B");
    return 1;
}
var common = new StringCommon_old(args[0], args[1], true);
Console.WriteLine($"Sub1: \"{common.Sub1.StrA}\" \"{common.Sub1.StrB}\"");
Console.WriteLine($"Sub2: \"{common.Sub2.StrA}\" \"{common.Sub2.StrB}\"");
Console.WriteLine($"Sub3: \"{common.Sub3.StrA}\" \"{common.Sub3.StrB}\"");
Console.WriteLine($"FirstDiff: \"{StringCommon_old.FirstDiff(args[0], args[1])}\"");
return 0;
