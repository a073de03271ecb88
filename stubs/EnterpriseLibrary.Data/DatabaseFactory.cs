// Replaces Enterprise Library's Data Access block, which is not served here.
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Data.Oracle;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    public static class DatabaseFactory
    {
        /// <summary>Opens the named entry of the application's connectionStrings.</summary>
        public static Database CreateDatabase(string name)
        {
            ConnectionStringSettings settings = name == null ? null : ConfigurationManager.ConnectionStrings[name];
            if (settings == null)
                throw new ConfigurationErrorsException("The connection string '" + name + "' is not configured.");
            switch (settings.ProviderName)
            {
                case "System.Data.SqlClient": return new SqlDatabase(settings.ConnectionString);
                case "System.Data.OracleClient": return new OracleDatabase(settings.ConnectionString);
            }
            // GetFactory(invariantName) fails inside some Mono AppDomains; the configured row works.
            DataRow row = DbProviderFactories.GetFactoryClasses().Rows.Cast<DataRow>()
                .FirstOrDefault(r => (string)r["InvariantName"] == settings.ProviderName);
            if (row == null)
                throw new ConfigurationErrorsException("The provider '" + settings.ProviderName + "' is not registered.");
            return new GenericDatabase(settings.ConnectionString, DbProviderFactories.GetFactory(row));
        }
    }

    /// <summary>A database over any other provider's DbProviderFactory.</summary>
    internal class GenericDatabase : Database
    {
        public GenericDatabase(string connectionString, DbProviderFactory factory) : base(connectionString, factory) { }
    }
}
