/*
 * Declares log storage: Log takes a Logger entry and returns a bool, and GetLoggers returns one
 * tenant's Logger list.
 */
using EntityModels;
using System.Collections.Generic;
namespace Business.DbService
{
    public interface ILoggerDbService
    {
        #region Public Methods
        List<Logger> GetLoggers(long TenantId, ConnectionConfiguration connectionConfiguration);
        bool Log(Logger Logger, ConnectionConfiguration connectionConfiguration);
        #endregion
    }
}
