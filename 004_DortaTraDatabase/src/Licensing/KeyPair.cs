/*
 * A pair of integers with value equality. DongleHasp uses it for the two dongle passwords and for
 * the product keys read from dongle words 0 and 1, with Empty (0, 0) as the result of a failed
 * read.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public struct KeyPair
    {
        public static readonly KeyPair Empty = new KeyPair(0, 0);
        public int m_iKey1;
        public int m_iKey2;

        public KeyPair(int iKey1, int iKey2)
        {
            m_iKey1 = iKey1;
            m_iKey2 = iKey2;
        }

        public int Key1
        { get { return (m_iKey1); } }

        public int Key2
        { get { return (m_iKey2); } }

        /// <summary>
        /// XOR makes (a, b) and (b, a) hash alike and makes any (x, x) hash to 0; Equals still
        /// tells these pairs apart.
        /// </summary>
        public override int GetHashCode()
        {
            return (m_iKey1 ^ m_iKey2);
        }

        public bool Equals(KeyPair keys)
        {
            return (m_iKey1 == keys.m_iKey1 && m_iKey2 == keys.m_iKey2);
        }

        public override bool Equals(Object obj)
        {
            if (obj == null || !(obj is KeyPair))
            {
                return (false);
            }
            return (Equals((KeyPair)obj));
        }

        public static bool Equals(KeyPair keys1, KeyPair keys2)
        {
            return (keys1.Equals(keys2));
        }

        /// <summary>
        /// False unless both arguments are boxed KeyPair values, so a null on either side gives
        /// false.
        /// </summary>
        public static bool Equals(Object obj1, Object obj2)
        {
            if (obj1 is KeyPair == false)
            {
                return (false);
            }
            if (obj2 is KeyPair == false)
            {
                return (false);
            }
            return (Equals((KeyPair)obj1, (KeyPair)obj2));
        }
    }
}
