/*
 * Pairs a dongle memory index with the value stored for it. It is a class, so
 * ProductType.SetOptionType can change Value on an item inside a product's option list in place.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public class OptionType
    {
        public OptionType(int dongleMemIndex, int value)
        {
            m_DongleMemoryIndex = dongleMemIndex;
            m_Value = value;
        }

        public int Value
        {
            get
            {
                return m_Value;
            }

            set
            {
                m_Value = value;
            }
        }

        public int DongleMemoryIndex
        {
            get
            {
                return m_DongleMemoryIndex;
            }

            set
            {
                m_DongleMemoryIndex = value;
            }
        }

        public bool Equals(OptionType type)
        {
            // Both the index and the value must match; for example, index 8 with value 1 differs
            // from index 8 with value 0.
            return (m_DongleMemoryIndex == type.DongleMemoryIndex) &&
                   (m_Value == type.Value);
        }

        public override bool Equals(Object obj)
        {
            return ((obj != null) &&
                    (obj is OptionType) &&
                     this.Equals((OptionType)obj));
        }

        private int m_DongleMemoryIndex;
        private int m_Value;
    }
}
