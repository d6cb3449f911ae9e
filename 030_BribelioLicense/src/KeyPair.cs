/*
 * Pairs two integers and compares pairs by value: two KeyPair objects are equal when both Key1 and
 * Key2 match. Every Equals overload ends in the typed Equals(KeyPair).
 */
using System;

namespace Bribelio.License
{
    public class KeyPair
    {
        public  int m_key1;
        public  int m_key2;

        public KeyPair(int ikey1, int ikey2)
        {
            m_key1 = ikey1;
            m_key2 = ikey2;
        }

        public int Key1
        {
            get { return m_key1; }
        }

        public int Key2
        {
            get { return m_key2; }
        }

        public override int GetHashCode()
        {
            // XOR makes equal pairs share a hash, but swapped pairs collide: (3, 5) and (5, 3)
            // both give 6.
            return m_key1 ^ m_key2;
        }

        // If the passed parameters are the same as the class members, then 
        // they are equal. 
        public bool Equals(KeyPair keys)
        {
            return ((keys.Key1 == Key1) && (keys.Key2 == Key2));
        }

        /// <summary>
        /// The exact type check means an instance of a class derived from KeyPair never equals one
        /// here.
        /// </summary>
        public override bool Equals(object obj)
        {
            // If parameter is null return false.
            if (obj == null || obj.GetType() != typeof(KeyPair))
            {
                return false;
            }
            else
            {
                return this.Equals((KeyPair)obj);
            }

        }

        public static bool Equals(KeyPair keys1, KeyPair keys2)
        {
            return keys1.Equals(keys2);
        }

        public static bool Equals(object obj1, object obj2)
        {
            if (obj1.GetType() != typeof(KeyPair))
            {
                return false;
            }
            else if (obj2.GetType() != typeof(KeyPair))
            {
                return false;
            }
            else
            {
                return Equals((KeyPair)obj1, (KeyPair)obj2);
            }

        }


        /// <summary>
        /// Shared (0, 0) instance; because equality is by value, any new KeyPair(0, 0) also Equals
        /// it.
        /// </summary>
        public static readonly KeyPair Empty = new KeyPair(0, 0);

    }
}
