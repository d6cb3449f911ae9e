/*
 * Supplies NHibernate with set collection types whose properties are System.Collections.Generic
 * ISet<T>, backed by HashSet<T> or, for sorted sets, by SortedSet<T> with the mapped comparer. The
 * factory's overrides construct the local GenericSetType<T>, which shadows NHibernate's type of
 * the same name inside this namespace. GenericSortedSetType<T> builds on that local type and adds
 * only the comparer.
 */
using System;
using System.Collections.Generic;

using NHibernate;
using NHibernate.Collection;
using NHibernate.Collection.Generic;
using NHibernate.Engine;
using NHibernate.Persister.Collection;
using NHibernate.Type;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class Net4CollectionTypeFactory : DefaultCollectionTypeFactory
    {
        public override CollectionType Set<T>(string role, string propertyRef)
        {
            return new GenericSetType<T>(role, propertyRef);
        }

        public override CollectionType SortedSet<T>(string role, string propertyRef, IComparer<T> comparer)
        {
            return new GenericSortedSetType<T>(role, propertyRef, comparer);
        }
    }

    [Serializable]
    public class GenericSortedSetType<T> : GenericSetType<T>
    {
        private readonly IComparer<T> comparer;
        public GenericSortedSetType(string role, string propertyRef, IComparer<T> comparer) : base(role, propertyRef)
        {
            this.comparer = comparer;
        }

        public override object Instantiate(int anticipatedSize)
        {
            return new SortedSet<T>(comparer);
        }

        public IComparer<T> Comparer
        {
            get { return comparer; }
        }
    }
    [Serializable]
    public class GenericSetType<T> : NHibernate.Type.GenericSetType<T>
    {
        public GenericSetType(string role, string propertyRef) : base(role, propertyRef)
        {
        }

        /// <summary>
        /// Reports ISet&lt;T&gt; as the property type that mapped entities must declare.
        /// </summary>
        public override Type ReturnedClass
        { get { return typeof(ISet<T>); } }

        /// <summary>
        /// Creates an empty persistent set bound to the session when a collection is loaded;
        /// persister and key are not used here.
        /// </summary>
        public override IPersistentCollection Instantiate(
            ISessionImplementor session, ICollectionPersister persister, object key)
        { return new PersistentGenericSet<T>(session); }

        public override IPersistentCollection Wrap(ISessionImplementor session, object collection)
        {
            // An ISet<T> is wrapped as it is; any other ICollection<T> is copied into a
            // HashSet<T>, so a list [a, a, b] becomes {a, b}.
            var setCollection = collection as ISet<T>;
            if (setCollection == null)
            {
                var enumerableCollection = collection as ICollection<T>;
                if (enumerableCollection == null)
                {
                    throw new HibernateException(
                        Role + " must be an implementation of ISet<T> or ICollection<T>");
                }
                setCollection = new HashSet<T>(enumerableCollection);
            }
            return new PersistentGenericSet<T>(session, setCollection);
        }

        /// <summary>
        /// Returns an empty HashSet&lt;T&gt; and ignores anticipatedSize.
        /// </summary>
        public override object Instantiate(int anticipatedSize)
        { return new HashSet<T>(); }

        /// <summary>
        /// Clear and Add both cast to ISet&lt;T&gt;, so the collection passed in must implement it.
        /// </summary>
        protected override void Clear(object collection)
        { ((ISet<T>)collection).Clear(); }

        protected override void Add(object collection, object element)
        { ((ISet<T>)collection).Add((T)element); }
    }
}
