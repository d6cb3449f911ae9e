/*
 * Builds NHibernate configurations and session factories for the instrument data cache from
 * configuration keys. The provider name decides the connection string and, for SQL Server CE 4.0
 * or SQLExpress, the dialect and driver; for CE the database file is created or repaired while the
 * configuration is built. Mappings come from every non-abstract class implementing IEntityMap in
 * the assembly that declares IDatabaseSessionFactory, and are compiled and added each time a
 * configuration or factory is built. Table and column names are then quoted where they clash with
 * reserved words.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.IO;
using System.Linq;
using System.Reflection;
using LORLEDOR.Cache.Instrument;
using LORLEDOR.Cache.Instrument.Data;
using LORLEDOR.Core;
using NHibernate;
using NHibernate.Cfg;
using NHibernate.Cfg.Loquacious;
using NHibernate.Cfg.MappingSchema;
using NHibernate.Dialect;
using NHibernate.Driver;
using NHibernate.Event;
using NHibernate.Mapping.ByCode;
using NHibernate.Tool.hbm2ddl;
using Configuration = NHibernate.Cfg.Configuration;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class DatabaseSessionFactory : IDatabaseSessionFactory
    {
        /// <summary>
        /// Static, so every instance in the process takes turns creating the data directory and
        /// checking the CE database file.
        /// </summary>
        private static object fileLock = new object();
       
        public DatabaseSessionFactory(IConfigurationProvider configurationProvider)
        {
            ConfigProvider = configurationProvider;
            // This configuration holds the connection and listeners but no mappings;
            // BuildConfigurationFactory and BuildSessionFactory each build their own.
            Configuration = NHibernateConfiguration(ConfigProvider["Instrument.Data.Cache.Database.ProviderName"]);
        }

        public IConfigurationProvider ConfigProvider { get; protected set; }

        public Configuration Configuration { get; protected set; }

        public Configuration BuildConfigurationFactory()
        {
            var config = NHibernateConfiguration(ConfigProvider["Instrument.Data.Cache.Database.ProviderName"]);
            var mappings = GetMappings();
            config.AddMapping(mappings);

            SchemaMetadataUpdater.QuoteTableAndColumns(config);

            return config;
        }

        public ISessionFactory BuildSessionFactory(bool initializeData)
        {
            var sessionFactory = BuildSessionFactory(ConfigProvider["Instrument.Data.Cache.Database.ProviderName"]);

            if (initializeData)
            {
                InitializeDatabaseData(sessionFactory);
            }

            return sessionFactory;
        }

        public ISessionFactory BuildSessionFactory(string databaseProviderName)
        {
            var config = NHibernateConfiguration(databaseProviderName);
            var mappings = GetMappings();
            config.AddMapping(mappings);

            SchemaMetadataUpdater.QuoteTableAndColumns(config);

            // Because SchemaAction is Update, building the factory also updates the database
            // schema to match the mappings.
            return config.BuildSessionFactory();
        }
        
        private string GetConnectionString(string databaseProviderName)
        {
            // The comparison is exact and case-sensitive; any other name, such as
            // "System.Data.SqlServerCe.4.0", yields a SQL CE connection string built from the file
            // path under the application data folder, the maximum buffer size and the maximum
            // database size.
            if (databaseProviderName == "SQLExpress")
            {
                return ConfigProvider["Instrument.Data.Cache.Database.SQLExpress.ConnectionString"];
            }
            else
            {
                return string.Format("Data Source={0}; Case Sensitive=True; Persist Security Info=False; Max Buffer Size={1}; Max Database Size={2};",
                                     Utility.GetApplicationDataPath(null, ConfigProvider["Instrument.Data.Cache.Database.FileName"]),
                                     ConfigProvider["Instrument.Data.Cache.Database.MaxBufferSize"],
                                     ConfigProvider["Instrument.Data.Cache.Database.MaxSize"]);
            }
        }

        private HbmMapping GetMappings()
        {
            var mapper = new ModelMapper();
            var assembly = typeof (IDatabaseSessionFactory).Assembly;

            // Only concrete classes are taken, since the mapper creates an instance of each type
            // it is given.
            mapper.AddMappings(assembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract && typeof (IEntityMap).IsAssignableFrom(t)));

            return mapper.CompileMappingForAllExplicitlyAddedEntities();
        }

        private void InitializeDatabaseData(ISessionFactory sessionFactory)
        {

        }

        private Configuration NHibernateConfiguration(string databaseProviderName)
        {
            var config = new Configuration();

            // Every insert and update passes through an EntityEventListener before its SQL is
            // issued.
            config.EventListeners.PreUpdateEventListeners = new IPreUpdateEventListener[] { new EntityEventListener() };
            config.EventListeners.PreInsertEventListeners = new IPreInsertEventListener[] { new EntityEventListener() };
            // Up to 250 statements are sent to the database per batch.
            config.SetProperty("adonet.batch_size", "250");
            config.DataBaseIntegration(
                   db =>
                   {
                       var connectionStr = this.GetConnectionString(databaseProviderName);
                       // AutoQuote quotes reserved words in names when the schema is generated or
                       // updated.
                       db.KeywordsAutoImport = Hbm2DDLKeyWords.AutoQuote;
                       db.SchemaAction = SchemaAutoAction.Update;
                       db.ConnectionString = this.GetConnectionString(databaseProviderName);

                       // For any provider other than these two names, no dialect or driver is set
                       // here.
                       if (databaseProviderName.Equals("System.Data.SqlServerCe.4.0", StringComparison.OrdinalIgnoreCase))
                       {
                           lock (fileLock)
                           {
                               // The directory must exist before CreateDatabase can write the file
                               // into it.
                               if (!Directory.Exists(Utility.GetApplicationDataPath(null, null))) { Directory.CreateDirectory(Utility.GetApplicationDataPath(null, null)); }

                               try
                               {
                                   using (SqlCeEngine engine = new SqlCeEngine(connectionStr))
                                   {
                                       if (!File.Exists(Utility.GetApplicationDataPath(null, ConfigProvider["Instrument.Data.Cache.Database.FileName"])))
                                       {
                                           engine.CreateDatabase();
                                       }

                                       // If verification fails, the first repair tries to keep
                                       // every row it can; if that throws a SqlCeException, a
                                       // second repair recovers corrupted rows instead.
                                       if (!engine.Verify())
                                       {
                                           try
                                           {
                                               engine.Repair(null, RepairOption.RecoverAllPossibleRows);
                                           } 
                                           catch (SqlCeException)
                                           {
                                               engine.Repair(null, RepairOption.RecoverCorruptedRows);
                                           }
                                       }
                                   }
                               }
                               catch (Exception)
                               {
                                   throw;
                                   
                               }
                           }

                           // The modified dialect reports that paging limits can be bound as
                           // parameters.
                           db.Dialect<ModifiedMsSqlCe40Dialect>();
                           db.Driver<SqlServerCeDriver>();
                       }
                       else if(databaseProviderName.Equals("SQLExpress", StringComparison.OrdinalIgnoreCase))
                       {
                           // The SQLExpress path uses the SQL Server dialect, with the SQL
                           // Server client driver.
                           db.Dialect<MsSql2008Dialect>();
                           db.Driver<Sql2008ClientDriver>();
                       }
                   });

            return config;
        }
    }

    public class ModifiedMsSqlCe40Dialect : MsSqlCe40Dialect
    {
        /// <summary>
        /// Returning true lets NHibernate pass row limits as query parameters rather than inlining
        /// them into the SQL.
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
