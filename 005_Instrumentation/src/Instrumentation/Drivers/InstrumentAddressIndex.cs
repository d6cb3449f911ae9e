/*
 * Steps through a range of instrument addresses, 1 to 100 by default, passing over any address
 * listed in SkippedIndexes. First and Last jump to the ends of the range. Next and Prev move to
 * the neighbouring address that is not skipped and return false once the move leaves the range.
 * IsValid reports whether the current address still lies within MinIndex..MaxIndex.
 */
using System;


namespace Instrumentation.Drivers
{
    public class InstrumentAddressIndex
    {
        private int m_iIndexCurrent;
        private int m_iIndexMin;
        private int m_iIndexMax;
        private int[] m_arrSkipIndexes;

        public InstrumentAddressIndex()
        {
            m_iIndexMin = 1;
            m_iIndexMax = 100;
            m_iIndexCurrent = m_iIndexMin;
            m_arrSkipIndexes = null;
        }

        public int Index
        {
            get
            {
                return m_iIndexCurrent;
            }
            // Assignments are clamped into MinIndex..MaxIndex, so setting Index can bring a
            // position that stepped past the range back inside it.
            set
            {
                if (value < m_iIndexMin)
                {
                    value = m_iIndexMin;
                }
                else if (value > m_iIndexMax)
                {
                    value = m_iIndexMax;
                }

                m_iIndexCurrent = value;
            }
        }

        public int MinIndex
        {
            get
            {
                return m_iIndexMin;
            }
            // Changing a limit does not move the current index, which may then lie outside the
            // range until First, Last or Index is set.
            set
            {
                m_iIndexMin = value;
            }
        }

        public int MaxIndex
        {
            get
            {
                return m_iIndexMax;
            }
            set
            {
                m_iIndexMax = value;
            }
        }

        public int[] SkippedIndexes
        {
            get
            {
                return m_arrSkipIndexes;
            }
            set
            {
                m_arrSkipIndexes = value;
            }
        }

        public void First()
        {
            m_iIndexCurrent = m_iIndexMin;

            if (m_arrSkipIndexes != null)
            {
                // If the minimum itself is skipped, Next moves on to the first address that is not
                // skipped; with minimum 1 and skips {1,2}, the index ends at 3.
                if (Array.IndexOf<int>(m_arrSkipIndexes, m_iIndexCurrent) >= 0)
                {
                    Next();
                }
            }
        }

        public void Last()
        {
            m_iIndexCurrent = m_iIndexMax;

            if (m_arrSkipIndexes != null)
            {
                if (Array.IndexOf<int>(m_arrSkipIndexes, m_iIndexCurrent) >= 0)
                {
                    Prev();
                }
            }
        }

        /// <summary>
        /// Returns false without moving when the index is already out of range. Otherwise it steps
        /// up and keeps stepping while the address is in the skip list. With range 1 to 5, skips
        /// {2,3} and index 1, it lands on 4 and returns true. From 5 it reaches 6, stays there and
        /// returns false, and Prev then fails too until the index is reset.
        /// </summary>
        public bool Next()
        {
            if (!IsValid())
            {
                return false;
            }

            ++m_iIndexCurrent;
            if (m_arrSkipIndexes != null)
            {
                while (Array.IndexOf<int>(m_arrSkipIndexes, m_iIndexCurrent) >= 0)
                {
                    ++m_iIndexCurrent;
                }
            }

            return IsValid();
        }

        public bool Prev()
        {
            if (!IsValid())
            {
                return false;
            }

            --m_iIndexCurrent;
            if (m_arrSkipIndexes != null)
            {
                while (Array.IndexOf<int>(m_arrSkipIndexes, m_iIndexCurrent) >= 0)
                {
                    --m_iIndexCurrent;
                }
            }

            return IsValid();
        }

        public bool IsValid()
        {
            if (m_iIndexCurrent < m_iIndexMin)
            {
                return false;
            }

            if (m_iIndexCurrent > m_iIndexMax)
            {
                return false;
            }

            return true;
        }
    }
}
