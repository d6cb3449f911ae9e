/*
 * Stamps CreatedOn and ModifiedOn on IEntity instances just before NHibernate inserts or updates
 * them. Each value goes into the event's state array, which is what gets written to the row, and
 * onto the entity so the in-memory object matches.
 */
using System;
using NHibernate;
using NHibernate.Event;
using NHibernate.Persister.Entity;
using System.Threading;
using System.Threading.Tasks;

namespace LORLEDOR.Cache.Instrument.Setting
{
  public class EntityEventListener : IPreUpdateEventListener, IPreInsertEventListener
  {
    public bool OnPreInsert(PreInsertEvent insertEvent)
    {
      var instance = insertEvent.Entity as IEntity;
      if (instance == null)
      {
        return false;
      }

      var now = DateTime.Now;
      this.Set(insertEvent.Persister, insertEvent.State, "ModifiedOn", now);
      this.Set(insertEvent.Persister, insertEvent.State, "CreatedOn", now);
      instance.ModifiedOn = now;
      instance.CreatedOn = now;

      // Returning false lets the insert proceed; true would veto it.
      return false;
    }

    public bool OnPreUpdate(PreUpdateEvent updateEvent)
    {
      var instance = updateEvent.Entity as IEntity;
      if (instance == null)
      {
        return false;
      }

      var now = DateTime.Now;
      this.Set(updateEvent.Persister, updateEvent.State, "ModifiedOn", now);
      // Copies the entity's existing CreatedOn into the state, so an update keeps the original
      // creation time.
      this.Set(updateEvent.Persister, updateEvent.State, "CreatedOn", instance.CreatedOn);
      instance.ModifiedOn = now;

      return false;
    }

    /// <summary>
    /// Runs the synchronous handler and ignores the token.
    /// </summary>
    public Task<bool> OnPreInsertAsync(PreInsertEvent insertEvent, CancellationToken cancellationToken)
    {
      return Task.FromResult(this.OnPreInsert(insertEvent));
    }

    public Task<bool> OnPreUpdateAsync(PreUpdateEvent updateEvent, CancellationToken cancellationToken)
    {
      return Task.FromResult(this.OnPreUpdate(updateEvent));
    }

    private void Set(IEntityPersister persister, object[] state, string propertyName, object value)
    {
      // If the persister has no property with this name, the state is left unchanged instead of
      // failing.
      var index = Array.IndexOf(persister.PropertyNames, propertyName);
      if (index == -1)
      {
        return;
      }
      state[index] = value;
    }
  }

}
