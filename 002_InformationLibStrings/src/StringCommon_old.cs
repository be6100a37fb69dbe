/*
 * Holds a StringPair and splits it into three parts. Compare runs FindLongestMatch on the pair and
 * copies its Before, Match and After into Sub1, Sub2 and Sub3. Either constructor can call Compare
 * right away. Otherwise the Sub properties keep their default values until Compare is called. A
 * static helper returns the leading characters two strings share.
 */
using System;

using InformationLib.General;

namespace InformationLib.Strings
{
    public class StringCommon_old
    {
        private StringPair _str;
        private StringPair _sub1;
        private StringPair _sub2;
        private StringPair _sub3;

        #region PROPERTIES

        public StringPair Str
        {
            get { return _str; }
        }
        public StringPair Sub1
        {
            get { return _sub1; }
        }
        public StringPair Sub2
        {
            get { return _sub2; }
        }
        public StringPair Sub3
        {
            get { return _sub3; }
        }

        #endregion

        #region CONSTRUCTORS

        public StringCommon_old(StringPair pair, bool compareAutomatically)
        {
            _str = pair;
            if (compareAutomatically) Compare();
        }
        public StringCommon_old(string strA, string strB, bool compareAutomatically)
        {
            _str = new StringPair(strA, strB);
            if (compareAutomatically) Compare();
        }

        #endregion

        public void Compare()
        {
            _str.FindLongestMatch();
            _sub1 = _str.Before;
            _sub2 = _str.Match;
            _sub3 = _str.After;
        }
        public static string FirstDiff(string strA, string strB)
        {
            string output = "";
            char[] arrA = strA.ToCharArray();
            char[] arrB = strB.ToCharArray();
            // The loop stops at the shorter length or at the first mismatch, so the result is the
            // common prefix: "abcx" and "abdy" give "ab", and an empty input gives "".
            for (int i = 0;
                i < Math.Min(arrA.Length, arrB.Length) && arrA[i] == arrB[i];
                i++)
            {
                output += arrA[i];
            }
            return output;
        }
    }
}
