// Replaces Enterprise Library's Data Access block, which is not served here.
using System.Data.OracleClient;

namespace Microsoft.Practices.EnterpriseLibrary.Data.Oracle
{
    public class OracleDatabase : Database
    {
        public OracleDatabase(string connectionString) : base(connectionString, OracleClientFactory.Instance) { }
    }
}
