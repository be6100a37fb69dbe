/*
 * Checks with xUnit that StringCommon_old splits two strings into the parts ahead of their longest
 * shared run (Sub1), the run (Sub2) and the parts behind (Sub3), and that FirstDiff returns their
 * shared prefix.
 */
using InformationLib.General;
using InformationLib.Strings;
using Xunit;

public class StringCommonTests
{
    private static void AssertPair(string strA, string strB, StringPair pair)
    {
        Assert.Equal(strA, pair.StrA);
        Assert.Equal(strB, pair.StrB);
    }

    [Fact]
    public void CompareSplitsAroundTheLongestCommonRun()
    {
        var common = new StringCommon_old("the quick fox", "a quick brown fox", true);
        AssertPair("the", "a", common.Sub1);
        AssertPair(" quick ", " quick ", common.Sub2);
        AssertPair("fox", "brown fox", common.Sub3);
        AssertPair("the quick fox", "a quick brown fox", common.Str);
    }

    [Fact]
    public void WithoutAutomaticCompareTheSplitWaitsForCompare()
    {
        // With false the split stays null until Compare runs; "abc" is then the run, leaving "x"
        // ahead and "y" behind.
        var common = new StringCommon_old(new StringPair("xabc", "abcy"), false);
        Assert.Null(common.Sub1);
        Assert.Null(common.Sub2);
        Assert.Null(common.Sub3);
        common.Compare();
        AssertPair("x", "", common.Sub1);
        AssertPair("abc", "abc", common.Sub2);
        AssertPair("", "y", common.Sub3);
    }

    [Fact]
    public void TiesTakeTheFirstRunInEachString()
    {
        // "ab" and "cd" tie at two characters; "ab" wins by starting first in StrA, and StrB's
        // earlier "ab" at index 3 is taken.
        var common = new StringCommon_old("ab-cd", "cd+ab+ab", true);
        AssertPair("", "cd+", common.Sub1);
        AssertPair("ab", "ab", common.Sub2);
        AssertPair("-cd", "+ab", common.Sub3);
    }

    [Fact]
    public void NoSharedCharacterLeavesTheWholeStringsBefore()
    {
        var common = new StringCommon_old("abc", "xyz", true);
        AssertPair("abc", "xyz", common.Sub1);
        AssertPair("", "", common.Sub2);
        AssertPair("", "", common.Sub3);
    }

    [Fact]
    public void FirstDiffStopsAtTheFirstMismatchOrTheShorterString()
    {
        // These strings first differ at index 2, so the prefix is "ab".
        Assert.Equal("ab", StringCommon_old.FirstDiff("abcx", "abdy"));
        Assert.Equal("abc", StringCommon_old.FirstDiff("abc", "abcdef"));
        Assert.Equal("", StringCommon_old.FirstDiff("", "abc"));
    }
}
