/*
 * Identifies a product by its key pair and carries that product's option values, each keyed by
 * dongle memory index. Both constructors seed the same four options: Max Instruments at 0, and
 * Data Tables, Graphs and Particle Standard Reports at 1. Product identity, hashing and display
 * text depend only on the key pair. Options are read, written and compared separately through
 * GetOptionType, SetOptionType and OptionsEqual.
 */
using System;
using System.Collections.Generic;

namespace DortaTra.Database.Licensing
{
    public struct ProductType
    {
        public ProductType(KeyPair keys)
        {
            m_keyPair = keys;
            m_Options = new List<OptionType>();
            m_Options.Add(new OptionType(OptionKeys.OptionMaxInstruments, 0));
            m_Options.Add(new OptionType(OptionKeys.OptionDataTables, 1));
            m_Options.Add(new OptionType(OptionKeys.OptionGraphs, 1));
            m_Options.Add(new OptionType(OptionKeys.OptionParticleStdReports, 1));
        }

        public ProductType(string productVersion)
        {
            // Known product names select their key pair; any other string, including null, selects
            // ProductKeyPairs.ThisApplication.
            switch (productVersion)
            {
                case "DortaTra 7":
                    m_keyPair = ProductKeyPairs.DortaTra_v7;
                    break;
                case "DortaTra 2006":
                    m_keyPair = ProductKeyPairs.DortaTra_v5;
                    break;
                case "DortaTra 1.3.x":
                    m_keyPair = ProductKeyPairs.DortaTra_v3;
                    break;
                case "DortaTra 1.2.x":
                    m_keyPair = ProductKeyPairs.DortaTra_v2;
                    break;
                default:
                    m_keyPair = ProductKeyPairs.ThisApplication;
                    break;
            }
            m_Options = new List<OptionType>();
            m_Options.Add(new OptionType(OptionKeys.OptionMaxInstruments, 0));
            m_Options.Add(new OptionType(OptionKeys.OptionDataTables, 1));
            m_Options.Add(new OptionType(OptionKeys.OptionGraphs, 1));
            m_Options.Add(new OptionType(OptionKeys.OptionParticleStdReports, 1));
        }

        public KeyPair Keys
        {
            get
            {
                return m_keyPair;
            }
        }

        public bool IsUnknown()
        {
            // A key pair not found among the public KeyPair fields collected by ProductKeyPairs
            // marks the product unknown.
            return !(ProductKeyPairs.Contains(m_keyPair));
        }

        public override string ToString()
        {
            string sType = "";

            // The key pair is checked against each known pair in turn; a pair matching none gets
            // the unknown-product text.
            if (m_keyPair.Equals(ProductKeyPairs.DortaTra_v7))
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeDortaTra_v7);
            }
            else if (m_keyPair.Equals(ProductKeyPairs.DortaTra_v5))
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeDortaTra_v5);
            }
            else if (m_keyPair.Equals(ProductKeyPairs.DortaTra_v3))
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeDortaTra_v3);
            }
            else if (m_keyPair.Equals(ProductKeyPairs.DortaTra_v2))
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeDortaTra_v2);
            }
            else
            {
                sType = Convert.ToString(DortaTra.Core.Strings.ProductTypeUnknown);
            }

            return sType;
        }

        public override int GetHashCode()
        {
            return m_keyPair.GetHashCode();
        }

        public OptionType GetOptionType(int dongleMemoryIndex)
        {
            // Returns the first entry with the index, or null when there is none, which
            // LicenseSettings.IsOptionLicensed treats as unlicensed.
            foreach (OptionType type in m_Options)
            {
                if (dongleMemoryIndex == type.DongleMemoryIndex)
                {
                    return type;
                }
            }
            return null;
        }

        public void SetOptionType(OptionType updateOption)
        {
            bool bAdd = true;
            // Every entry with the index gets the new value in place. Only when none matched is
            // the given object itself appended, so later changes the caller makes to that object
            // also show in this list.
            foreach (OptionType type in m_Options)
            {
                if (type.DongleMemoryIndex == updateOption.DongleMemoryIndex)
                {
                    type.Value = updateOption.Value;
                    bAdd = false;
                }
            }
            if (bAdd)
            {
                m_Options.Add(updateOption);
            }
        }

        public bool OptionsEqual(ProductType type)
        {
            bool bEqual = true;
            // Only indexes present in both lists are compared; an index in just one list is
            // ignored. Example: this product has Graphs 1 and Maps 1, the other has Graphs 1 only,
            // and the result is true.
            foreach (OptionType myType in this.m_Options)
            {
                foreach (OptionType otherType in type.m_Options)
                {
                    if (myType.DongleMemoryIndex == otherType.DongleMemoryIndex)
                    {
                        bEqual = bEqual && (myType.Equals(otherType));
                    }
                }
            }
            return bEqual;
        }

        public bool Equals(ProductType type)
        {
            // Options are not part of identity: two products with the same key pair but different
            // option values are equal here. LicenseSettings.Equals checks options separately with
            // OptionsEqual.
            return (this.m_keyPair.Equals(type.m_keyPair));
        }

        public override bool Equals(Object obj)
        {
            return ((obj != null) &&
                    (obj is ProductType) &&
                     Equals((ProductType)obj));
        }

        private KeyPair m_keyPair;
        private List<OptionType> m_Options;
    }
}
