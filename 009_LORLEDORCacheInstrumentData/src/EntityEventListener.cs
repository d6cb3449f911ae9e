/*
 * Stamps creation and modification times on IEntity objects just before NHibernate inserts or
 * updates them, and passes other entities through untouched. Set writes into the event's state
 * array, which holds the values NHibernate will write to the row. The same times also go onto the
 * entity object so that it matches the row. The async handlers simply wrap the synchronous ones.
 */
using System;
using NH = global::NHibernate;
using NHibernate.Event;
using NHibernate.Persister.Entity;
using System.Threading;
using System.Threading.Tasks;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class EntityEventListener : IPreUpdateEventListener, IPreInsertEventListener
    {
        public bool OnPreInsert(PreInsertEvent insertEvent)
        {
            var entity = insertEvent.Entity as IEntity;
            if (null == entity)
                return false;

            DateTime now = DateTime.Now;
            Set(insertEvent.Persister, insertEvent.State, "ModifiedOn", now);
            // Both stamps share one DateTime.Now reading in local time, so a new row's CreatedOn
            // equals its ModifiedOn.
            Set(insertEvent.Persister, insertEvent.State, "CreatedOn", now);
            entity.ModifiedOn = now;
            entity.CreatedOn = now;
            // Returning false lets the insert go ahead, because true would veto it.
            return false;
        }

        public bool OnPreUpdate(PreUpdateEvent updateEvent)
        {
            var entity = updateEvent.Entity as IEntity;
            if (null == entity)
                return false;

            DateTime now = DateTime.Now;
            Set(updateEvent.Persister, updateEvent.State, "ModifiedOn", now);
            Set(updateEvent.Persister, updateEvent.State, "CreatedOn", entity.CreatedOn);
            entity.ModifiedOn = now;
            return false;
        }

        public Task<bool> OnPreInsertAsync(PreInsertEvent insertEvent, CancellationToken cancellationToken)
        {
            return Task.FromResult(OnPreInsert(insertEvent));
        }

        public Task<bool> OnPreUpdateAsync(PreUpdateEvent updateEvent, CancellationToken cancellationToken)
        {
            return Task.FromResult(OnPreUpdate(updateEvent));
        }

        private void Set(IEntityPersister persister, object[] state, string propertyName, object value)
        {
            // A property missing from the persister gives -1 and is skipped, so entities without
            // that column are left as they are.
            var index = Array.IndexOf(persister.PropertyNames, propertyName);
            if (index == -1)
                return;

            state[index] = value;
        }
    }
}
