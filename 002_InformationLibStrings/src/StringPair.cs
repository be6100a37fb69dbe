using System;

namespace InformationLib.General
{
    /// <summary>
    /// Two strings. FindLongestMatch splits them around the longest run of characters they share:
    /// Before, Match and After are each a pair of the parts ahead of the run, the run itself and the
    /// parts behind it, and stay null until it runs.
    /// </summary>
    public class StringPair
    {
        private readonly string _strA;
        private readonly string _strB;

        public StringPair(string strA, string strB)
        {
            _strA = strA;
            _strB = strB;
        }

        public string StrA { get { return _strA; } }
        public string StrB { get { return _strB; } }
        public StringPair Before { get; private set; }
        public StringPair Match { get; private set; }
        public StringPair After { get; private set; }

        /// <summary>
        /// Where runs tie, the first in StrA wins, then the first in StrB. With no shared character
        /// the match is empty, Before holds the whole strings and After is empty.
        /// </summary>
        public void FindLongestMatch()
        {
            int length = 0, startA = _strA.Length, startB = _strB.Length;
            for (int a = 0; a < _strA.Length; a++)
            {
                for (int b = 0; b < _strB.Length; b++)
                {
                    int n = 0;
                    while (a + n < _strA.Length && b + n < _strB.Length && _strA[a + n] == _strB[b + n]) n++;
                    if (n > length)
                    {
                        length = n;
                        startA = a;
                        startB = b;
                    }
                }
            }
            Before = new StringPair(_strA.Substring(0, startA), _strB.Substring(0, startB));
            Match = new StringPair(_strA.Substring(startA, length), _strB.Substring(startB, length));
            After = new StringPair(_strA.Substring(startA + length), _strB.Substring(startB + length));
        }
    }
}
