using System;

namespace LORLEDOR.Cache.Instrument
{
    /// <summary>
    /// A row of either cache: a Guid key and the creation and modification times that the entity
    /// event listeners stamp.
    /// </summary>
    public interface IEntity
    {
        Guid Id { get; set; }
        DateTime CreatedOn { get; set; }
        DateTime ModifiedOn { get; set; }
    }

    /// <summary>
    /// Marks a class map that the session factories register by scanning their assembly.
    /// </summary>
    public interface IEntityMap
    {
        bool IsMappingClass { get; }
    }

    /// <summary>
    /// A cache whose changes are kept or dropped together.
    /// </summary>
    public interface IUnitOfWork
    {
        void BeginTransaction();
        void Commit();
        void RollBack();
    }
}

namespace LORLEDOR.Cache.Instrument
{
    /// <summary>
    /// Base of the cache entities; members are virtual so NHibernate can load them lazily.
    /// </summary>
    public abstract class Entity : IEntity
    {
        protected Entity()
        {
        }

        protected Entity(Guid id)
        {
            Id = id;
        }

        public virtual Guid Id { get; set; }
        public virtual DateTime CreatedOn { get; set; }
        public virtual DateTime ModifiedOn { get; set; }
    }
}
