/*
 * Shared logger factory that passes only Entity Framework database command messages at Information
 * level to the debug output.
 */
using Microsoft.Extensions.Logging;

namespace PELTENOR.Data
{
    public static class EFLogging
    {
        public static readonly ILoggerFactory ConsoleLoggerFactory = LoggerFactory.Create(builder =>
        {
            // Every other category, and every other level, is filtered out.
            builder.AddFilter((category, level) => category == Microsoft.EntityFrameworkCore.Diagnostics.LoggerCategory<Microsoft.EntityFrameworkCore.DbLoggerCategory.Database.Command>.Name && level == LogLevel.Information);
            builder.AddDebug();
        });
    }
}
