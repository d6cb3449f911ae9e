/*
 * Builds NHibernate configurations and session factories for the instrument setting cache,
 * choosing connection string, dialect and driver from a provider name read from the configuration
 * provider. Every build goes through NHibernateConfiguration. For the SQL Server Compact 4.0
 * provider, that method also creates, verifies, repairs and compacts the database file under a
 * process-wide lock before it sets the dialect. Mappings come from scanning for IEntityMap classes
 * and are added only by the two build methods. The Configuration property set in the constructor
 * therefore carries no mappings.
 */
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using NHibernate;
using NHibernate.Cfg;
using NHibernate.Cfg.Loquacious;
using NHibernate.Cfg.MappingSchema;
using NHibernate.Dialect;
using NHibernate.Driver;
using NHibernate.Mapping.ByCode;
using NHibernate.Tool.hbm2ddl;
using System;
using System.Data.SqlServerCe;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LORLEDOR.Cache.Instrument.Setting
{
    public class DatabaseSessionFactory : IDatabaseSessionFactory
    {
        /// <summary>
        /// Static, so all instances in the process share it, and only one thread at a time checks,
        /// creates or repairs the database file.
        /// </summary>
        private static object fileLock = new object();

        public DatabaseSessionFactory(IConfigurationProvider configurationProvider)
        {
            ConfigProvider = configurationProvider;

            // create the cache configuration once when the cache starts
            Configuration = this.NHibernateConfiguration(ConfigProvider["Instrument.Setting.Cache.Database.ProviderName"]);
        }

        public IConfigurationProvider ConfigProvider { get; protected set; }

        public NHibernate.Cfg.Configuration Configuration { get; protected set; }

        public NHibernate.Cfg.Configuration BuildConfigurationFactory()
        {
            // A fresh configuration is built on each call instead of reusing the Configuration
            // property, so the Compact file checks run again every time.
            NHibernate.Cfg.Configuration configuration = this.NHibernateConfiguration(ConfigProvider["Instrument.Setting.Cache.Database.ProviderName"]);
            NHibernate.Cfg.MappingSchema.HbmMapping mapping = this.GetMappings();
            configuration.AddMapping(mapping);
            // Quotes mapped table and column names, on top of the keyword auto-quoting set in
            // NHibernateConfiguration.
            SchemaMetadataUpdater.QuoteTableAndColumns(configuration);
            return configuration;
        }

        public ISessionFactory BuildSessionFactory(bool initializeData)
        {
            // Always uses the configured provider name; initializeData only adds the
            // InitializeDatabaseData call once the factory exists.
            var sessionFactory = this.BuildSessionFactory(ConfigProvider["Instrument.Setting.Cache.Database.ProviderName"]);

            if (initializeData)
            {
                this.InitializeDatabaseData(sessionFactory);
            }

            return sessionFactory;
        }

        public ISessionFactory BuildSessionFactory(string databaseProviderName)
        {
            // Same steps as BuildConfigurationFactory, but for the given provider, and ending in a
            // built factory; with SchemaAction Update, building it alters the schema to match the
            // mappings.
            NHibernate.Cfg.Configuration configuration = this.NHibernateConfiguration(databaseProviderName);
            NHibernate.Cfg.MappingSchema.HbmMapping mapping = this.GetMappings();
            configuration.AddMapping(mapping);
            SchemaMetadataUpdater.QuoteTableAndColumns(configuration);

            return configuration.BuildSessionFactory();
        }

        public void Dispose()
        {
            // Drops the references only; this class holds no session factory, so nothing is closed
            // here.
            ConfigProvider = null;
            Configuration = null;
        }

        /// <summary>
        /// Only the exact, case-sensitive name SQLExpress reads a raw connection string; any other
        /// name, null or empty included, gets a Compact string whose Data Source is the configured
        /// file name resolved through Utility.GetApplicationDataPath.
        /// </summary>
        private string GetConnectionString(string databaseProviderName)
        {

            //Looks for raw Sql express connection string  only.
            if (!string.IsNullOrEmpty(databaseProviderName) && databaseProviderName.Equals("SQLExpress"))
            {
                return ConfigProvider["Instrument.Setting.Cache.Database.SQLExpress.ConnectionString"];
            }

            else
            {

                // set connection string to the default windows app data directory and to the MaxBufferSize and MaxSize retrieved from configuration
                return String.Format("Data Source={0}; Case Sensitive=True; Persist Security Info=False; Max Buffer Size={1}; Max Database Size={2};",
                    Utility.GetApplicationDataPath(path: ConfigProvider["Instrument.Setting.Cache.Database.FileName"]),
                    ConfigProvider["Instrument.Setting.Cache.Database.MaxBufferSize"],
                    ConfigProvider["Instrument.Setting.Cache.Database.MaxSize"]);
            }
        }

        private NHibernate.Cfg.MappingSchema.HbmMapping GetMappings()
        {
            // This always includes all entities in any class library we add that imlements the IEntityMap interface and is part of the engine setting library
            ModelMapper mapper = new ModelMapper();
            // Only the assembly defining IDatabaseSessionFactory is scanned; abstract map classes
            // are skipped.
            Assembly assembly = typeof(IDatabaseSessionFactory).Assembly;
            mapper.AddMappings(assembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract && typeof(IEntityMap).IsAssignableFrom(t)));
            return mapper.CompileMappingForAllExplicitlyAddedEntities();
        }

        private void InitializeDatabaseData(ISessionFactory sessionFactory)
        {
        }

        private NHibernate.Cfg.Configuration NHibernateConfiguration(string databaseProviderName)
        {
            NHibernate.Cfg.Configuration configuration = new NHibernate.Cfg.Configuration();

            // Each event gets its own EntityEventListener instance, and these assignments replace
            // any listeners already registered for those events.
            configuration.EventListeners.PreUpdateEventListeners = new NHibernate.Event.IPreUpdateEventListener[] { new EntityEventListener() };
            configuration.EventListeners.PreInsertEventListeners = new NHibernate.Event.IPreInsertEventListener[] { new EntityEventListener() };

            // Lets NHibernate send up to 250 statements per batch.
            configuration.SetProperty("adonet.batch_size", "250");

            configuration.DataBaseIntegration(db =>
            {
                string connectionString = GetConnectionString(databaseProviderName);

                // Reserved words used as names are quoted automatically.
                db.KeywordsAutoImport = Hbm2DDLKeyWords.AutoQuote;
                db.SchemaAction = SchemaAutoAction.Update;
                db.ConnectionString = connectionString;

                // Compared case-insensitively; any provider other than this one or SQLExpress gets
                // a connection string but no dialect or driver from this method.
                if (databaseProviderName.Equals("System.Data.SqlServerCe.4.0", StringComparison.OrdinalIgnoreCase))
                {

                    // Directory creation, file creation and repair all run under the lock, so
                    // concurrent builds don't race on the same file.
                    lock (fileLock)
                    {
                        // Create when doesn't exists.
                        if (!Directory.Exists(Utility.GetApplicationDataPath()))
                        {
                            // The data directory has to exist before SqlCeEngine can create the
                            // file inside it.
                            Directory.CreateDirectory(Utility.GetApplicationDataPath());
                        }

                        try
                        {
                            //Database sql ce auto-recovery: http://code.msdn.microsoft.com/windowsdesktop/Demo-on-SQL-Server-Compact-c8b09937
                            using (SqlCeEngine engine = new SqlCeEngine(connectionString))
                            {
                                // Orignal location is not within Setting class library, but at client level.  This now allows database to automatically start up and create itself if doesn't exist.
                                if (!File.Exists(Utility.GetApplicationDataPath(path: ConfigProvider["Instrument.Setting.Cache.Database.FileName"])))
                                {
                                    // Creates the file only when it is missing, so an existing
                                    // database keeps its data.
                                    engine.CreateDatabase();
                                }

                                // When verification fails, Repair rebuilds the file and keeps
                                // every row it can recover.
                                if (!engine.Verify())
                                {
                                    engine.Repair(null, RepairOption.RecoverAllPossibleRows);
                                }

                                // Compact runs only if the file verifies after any repair; a file
                                // that still fails is left uncompacted.
                                if (engine.Verify())
                                {
                                    engine.Compact(null);
                                }
                            }
                        }

                        catch (Exception)
                        {
                            throw;
                        }
                    }

                    db.Dialect<ModifiedMsSqlCe40Dialect>();
                    db.Driver<SqlServerCeDriver>();
                }

                else
                {
                    if (databaseProviderName.Equals("SQLExpress", StringComparison.OrdinalIgnoreCase))
                    {
                        // The SQL Express branch uses the SQL Server dialect together with the
                        // SQL client driver.
                        db.Dialect<MsSql2008Dialect>();
                        db.Driver<Sql2008ClientDriver>();
                    }
                }
            });
            return configuration;
        }
    }

    public class ModifiedMsSqlCe40Dialect : MsSqlCe40Dialect
    {
        /// <summary>
        /// Reports that row limits can be passed as query parameters instead of literals embedded
        /// in the SQL.
        /// </summary>
        public override bool SupportsVariableLimit
        {
            get
            {
                return true;
            }
        }
    }
}
