using Microsoft.Extensions.Configuration;
using PELTENOR.Data;

namespace PELTENOR.Core.Configurations
{
	/// <summary>
	/// Extension methods for adding Entity Framework configuration source to IConfigurationBuilder
	/// </summary>
	public static class EntityFrameworkConfigurationExtensions
	{
		/// <summary>
		/// Adds entity framework configuration source to the builder.
		/// Loads global application settings.
		/// </summary>
		public static IConfigurationBuilder AddEntityFrameworkConfiguration(
			this IConfigurationBuilder builder,
			string connectionString,
			QWDbType dbType)
		{
			return builder.Add(new EntityFrameworkConfigurationSource(connectionString, dbType, isApplicationSettings: false));
		}

		/// <summary>
		/// Adds entity framework configuration source to the builder for application-specific settings.
		/// Loads application settings for the specified application from the ApplicationKeys table.
		/// </summary>
		public static IConfigurationBuilder AddEntityFrameworkConfigurationForApplication(
			this IConfigurationBuilder builder,
			string applicationFileName,
			QWDbType dbType)
		{
			var connectionString = QWApplicationDbContext.BuildConnectionString(applicationFileName);
			return builder.Add(new EntityFrameworkConfigurationSource(connectionString, dbType, isApplicationSettings: true, cacheDurationMinutes: 0));
		}
	}
}
