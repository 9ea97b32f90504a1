/*
 * Forwards log reads and writes to the injected ILogger repository: GetLoggers returns the
 * tenant's entries and Log stores one.
 */
#region

using System.Collections.Generic;
using EntityModels;
using Providers.IRepositories;

#endregion

namespace Business.DbService
{
    public class LoggerDbService : ILoggerDbService
    {
        #region Properties

        /// <summary>
        /// The repository both methods delegate to.
        /// </summary>
        private readonly ILogger _ILogger;

        #endregion

        #region Constructor

        public LoggerDbService(ILogger ILogger)
        {
            _ILogger = ILogger;
        }

        #endregion

        #region Methods

        public List<Logger> GetLoggers(long TenantId, ConnectionConfiguration connectionConfiguration)
        {
            return _ILogger.GetLoggers(TenantId, connectionConfiguration);
        }

        /// <summary>
        /// The true or false result comes straight from the repository.
        /// </summary>
        public bool Log(Logger Logger, ConnectionConfiguration connectionConfiguration)
        {
            return _ILogger.Log(Logger, connectionConfiguration);
        }

        #endregion
    }
}
