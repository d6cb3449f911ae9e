namespace LORLEDOR.Cache.Instrument.Setting
{
    using NHibernate.Mapping.ByCode.Conformist;

    /// <summary>
    /// Shared base for every entity map of the setting cache: Guid key plus creation and
    /// modification timestamps.
    /// </summary>
    public class EntityMapping<T> : ClassMapping<T> where T : class, IEntity
    {
        public EntityMapping()
        {
            this.DynamicInsert(true);
            this.DynamicUpdate(false);
            this.Lazy(true);

            this.Id(m => m.Id, m => m.Generator(NHibernate.Mapping.ByCode.Generators.GuidComb));
            this.Property(p => p.CreatedOn);
            this.Property(p => p.ModifiedOn);
        }
    }
}
