using System;
using System.Collections.Generic;
using System.Globalization;


using Bribelio.Core.Resources;

using static DortaTra.DataStructures.ResourceServices;

using System.Collections.ObjectModel;

namespace DortaTra.Database
{
        /// <summary>
        /// An enum-like value. It holds an invariant name, used for storage and comparison, and a
        /// localized resource, used only for display.
        /// </summary>
        public struct WindowState
        {
            #region State Constants
            /// <summary>
            /// The four resources are fetched once, when the type is first initialized.
            /// </summary>
            public static readonly WindowState Normal = new WindowState("Normal", Strings.FetchResource("WindowStateNormal"));
            public static readonly WindowState Minimized = new WindowState("Minimized", Strings.FetchResource("WindowStateMinimized"));
            public static readonly WindowState Maximized = new WindowState("Maximized", Strings.FetchResource("WindowStateMaximized"));
            public static readonly WindowState FullScreen = new WindowState("FullScreen", Strings.FetchResource("WindowStateFullScreen"));
            #endregion

            #region variables, classes
            private string m_sInvariantName;
            private Resource<string> m_resName;

            #endregion

            #region Private Constructor

            /// <summary>
            /// A null or empty invariant name is rejected here. Every constructed value therefore
            /// has a name to compare and hash.
            /// </summary>
            private WindowState(string sInvariantName, Resource<string> resName)
            {

                if (string.IsNullOrEmpty(sInvariantName))
                {
                    throw new ArgumentNullException("sInvariantname");
                }
                if (resName == null)
                {
                    throw new ArgumentNullException("resName");
                }

                m_sInvariantName = sInvariantName;
                m_resName = resName;
            }
            #endregion

            #region Public Methods

            /// <summary>
            ///  Provides the text representation of the enum value.
            /// </summary>
            /// <returns>A text representation of the enum value.</returns>
            public string ToInvariantString()
            {
                return m_sInvariantName;
            }

            /// <summary>
            ///  Gets the text representation of the enum value
            ///  in the current culture.
            /// </summary>
            /// <returns>The display text of the value.</returns>
            public override string ToString()
            {
                return ToString(CultureInfo.CurrentCulture);
            }

            /// <summary>
            ///  Gets the text representation of the enum value in the requested
            ///  culture.
            /// </summary>
            /// <param name="culture">The culture for the text representation.</param>
            /// <returns>The display text of the value.</returns>
            public string ToString(CultureInfo culture)
            {
                // Covers default(WindowState), which skips the private constructor and leaves both
                // fields null.
                if (m_resName == null)
                {
                    return string.Empty;
                }
                else
                {
                    return m_resName.FetchValue(culture);
                }
            }

            /// <summary>
            /// Gets the hash-code for this enum value.
            /// </summary>
            /// <returns>The hash-code of the invariant name.</returns>
            public override int GetHashCode()
            {
                return m_sInvariantName == null ? 0 : m_sInvariantName.GetHashCode();
            }

            /// <summary>
            ///  Indicates whether this state is wholly equal to a given value.
            ///  To be equal, the other value must not be null, must be of the
            ///  same type, and have the same value.
            /// </summary>
            /// <param name="obj">The value to compare to.</param>
            /// <returns>True if the values were equal.</returns>
            public override bool Equals(object obj)
            {
                if (obj != null && obj is WindowState)
                {
                    return Equals((WindowState)obj);
                }
                else
                {
                    return false;
                }
            }

            /// <summary>
            ///  Indicates whether the invariant names of this state equals
            ///  the invariant name of the specified state.
            /// </summary>
            /// <param name="state">The state to compare to.</param>
            /// <returns>True if the invariant values were equal.</returns>
            public bool Equals(WindowState state)
            {
                // string.Equals is ordinal and case-sensitive. Display text and culture play no
                // part.
                return string.Equals(m_sInvariantName, state.m_sInvariantName);
            }
            #endregion

            #region State Services

            private static ReadOnlyCollection<WindowState> s_colStates;

            /// <summary>
            ///  Provides a read-only collection of the states.
            /// </summary>
            public static IEnumerable<WindowState> Collection
            {
                get
                {
                    // Built lazily without a lock. Two concurrent first reads may each build a
                    // list, but both hold the same four values.
                    if (s_colStates == null)
                    {
                        List<WindowState> lstStates =
                            new List<WindowState>(){
                            Normal,Minimized,
                            Maximized, FullScreen, };

                        s_colStates = new ReadOnlyCollection<WindowState>(lstStates);
                    }
                    return s_colStates;
                }
            }

            /// <summary>
            /// On a false return, result keeps the value the caller passed in. A null or empty text
            /// returns false without searching, and matching is case-sensitive.
            /// </summary>
            public static bool TryParseInvariant(string sText, ref WindowState result)
            {
                if (!string.IsNullOrEmpty(sText))
                {
                    foreach (WindowState state in Collection)
                    {
                        if (state.ToInvariantString().Equals(sText))
                        {
                            result = state;
                            return true;
                        }
                    }
                }
                return false;
            }

            #endregion
        }

    
}
