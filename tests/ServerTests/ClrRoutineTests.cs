// Jobs 002, 004, 005 and 007: the CLR routines as the host (stubs/SqlClr) runs them.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;

/// <summary>
/// Runs the CLR routines in process through the host's Program.Run and checks their output and exit
/// codes, along with how a routine's static field is shared.
/// </summary>
public class ClrRoutineTests
{
    /// <summary>
    /// The assembly's full path is put before the routine name and its arguments; carriage returns
    /// are removed so that expected output can be written with "\n" alone.
    /// </summary>
    static (int Code, string Output) Host(string assembly, params string[] args)
    {
        var output = new StringWriter();
        var code = Program.Run(args.Prepend(Path.Combine(AppContext.BaseDirectory, assembly)).ToArray(), output);
        return (code, output.ToString().Replace("\r", ""));
    }

    [Fact]
    public void HelloWorldSendsItsTextThroughThePipe() =>
        Assert.Equal((0, "Hello World\n"), Host("HelloWorld.dll", "HelloWorld"));

    [Fact]
    public void DefaultParmsIsTheSumOrNullWhenAnArgumentIsNull()
    {
        Assert.Equal("6\n", Host("DefaultParms.dll", "DefaultParms", "1", "2", "3").Output);
        // A "NULL" argument makes the result Null in place of the sum.
        Assert.Equal("Null\n", Host("DefaultParms.dll", "DefaultParms", "1", "NULL", "3").Output);
    }

    [Fact]
    public void AnUnknownRoutineOrABadArgumentIsReported()
    {
        // Exit code 1 is returned both for a routine name the assembly lacks and for an argument
        // that cannot be parsed.
        Assert.Equal(1, Host("DefaultParms.dll", "NoSuchRoutine").Code);
        Assert.Equal(1, Host("DefaultParms.dll", "DefaultParms", "one", "2", "3").Code);
    }

    [Fact]
    public void GetNumbersGivesFiveRows() =>
        Assert.Equal("num\n1\n22\n333\n4444\n55555\n", Host("TVFs.dll", "GetNumbers").Output);

    [Fact]
    public void FibonacciGivesNextAndPreviousForEachRow() =>
        Assert.Equal("next\tprev\n1\t0\n1\t1\n2\t1\n3\t2\n5\t3\n", Host("TVFs.dll", "Fibonacci", "0", "1", "5").Output);

    [Fact]
    public void InitMethodGivesTheTwelveMonthsOfACulture()
    {
        var lines = Host("TVFs.dll", "CTest.InitMethod", "fr-FR").Output.Split('\n');
        // Fourteen pieces: a header, the twelve months, and an empty string after the final
        // newline.
        Assert.Equal(14, lines.Length);
        Assert.Equal("1\tjanvier\tjanv.", lines[1]);
        Assert.Equal("12\tdécembre\tdéc.", lines[12]);
    }

    [Fact]
    public void InitMethodRefusesAMalformedCultureBeforeAnyRow()
    {
        // The exit code is 1, and the output begins with the exception's type name.
        var (code, output) = Host("TVFs.dll", "InitMethod", "not a culture");
        Assert.Equal(1, code);
        Assert.StartsWith("CultureNotFoundException", output);
    }

    [Fact]
    public void SharedStateIsOneValueForEveryReferenceInTheDomain()
    {
        UnsafeAsm.SharedState.somevar = 42;
        // Loading the same file again by path returns the type already in the domain, so its
        // static field holds the 42 just set.
        var loaded = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "UnsafeAsm.dll")).GetType("UnsafeAsm.SharedState");
        Assert.Equal(42, loaded.GetField("somevar").GetValue(null));
    }
}
