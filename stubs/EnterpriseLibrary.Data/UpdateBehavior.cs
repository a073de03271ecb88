// Replaces Enterprise Library's Data Access block, which is not served here.
namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    /// <summary>How UpdateDataSet meets a row that fails.</summary>
    public enum UpdateBehavior
    {
        /// <summary>Stops at the failing row.</summary>
        Standard,
        /// <summary>Skips the failing row and goes on.</summary>
        Continue,
        /// <summary>Runs all rows in one transaction, rolled back on a failure.</summary>
        Transactional
    }
}
