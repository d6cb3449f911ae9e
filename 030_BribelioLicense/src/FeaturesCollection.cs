/*
 * Keeps an ordered list of Feature objects and refuses duplicates, as judged by Feature.Equals. It
 * also gives a count, clearing, read-only indexing and non-generic enumeration over that same
 * list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bribelio.License
{
    public class FeaturesCollection : System.Collections.IEnumerable
    {
        private List<Feature> m_FeatureList = new List<Feature>();

        public void Add(Feature item)
        {
            // Add scans every stored feature before inserting, so each insert costs one Equals
            // call per entry. A match leaves the list unchanged instead of throwing.
            bool itemFound = false;
            foreach (Feature temp in m_FeatureList)
            {
                if (temp.Equals(item))
                {
                    itemFound = true;
                }
            }

            if (!itemFound)
            {
                m_FeatureList.Add(item);
            }
        }
        public void Remove(Feature item)
        {
            foreach (Feature temp in m_FeatureList)
            {
                if (temp.Equals(item))
                {
                    m_FeatureList.Remove(item);
                    // Leaving the loop right after the removal keeps the enumerator from moving on
                    // over a list that has just been changed, which would throw.
                    break;
                }
            }
        }
        public int Count()
        {
            return m_FeatureList.Count();
        }

        public void Clear()
        {
            m_FeatureList.Clear();
        }

        public Feature this[int index]
        {
            get
            {
                return m_FeatureList[index];
            }
        }

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_FeatureList.GetEnumerator();
        }

        #endregion
    }
}
