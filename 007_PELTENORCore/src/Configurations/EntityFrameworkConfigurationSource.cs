using System;
using Microsoft.Extensions.Configuration;
using PELTENOR.Data;

namespace PELTENOR.Core.Configurations
{
	/// <summary>
	/// Configuration source that reads configuration values from the database using Entity Framework Core with caching
	/// </summary>
	public sealed class EntityFrameworkConfigurationSource : IConfigurationSource
	{
		/// <summary>
		/// Default value for cache duration (in minutes) when reading settings
		/// </summary>
		private const int DEFAULT_CACHE_DURATION_MINUTES = 2;

		private readonly string _connectionString;
		private readonly QWDbType _dbType;
		private readonly int _cacheDurationMinutes;
		/// <summary>
		/// True indicates that this source provides application-specific settings (true) rather than global settings (false).
		/// </summary>
		private readonly bool _isApplicationSettings;

		/// <summary>
		/// Initializes a new instance of EntityFrameworkConfigurationSource
		/// </summary>
		/// <param name="connectionString">Database connection string</param>
		/// <param name="dbType">Type of the database</param>
		/// <param name="isApplicationSettings">True indicates that this source provides application-specific settings (true) rather than global settings (false).</param>
		/// <param name="cacheDurationMinutes">How long in minutes should settings be cached, defaults to 2 minutes</param>
		public EntityFrameworkConfigurationSource(string connectionString, QWDbType dbType, bool isApplicationSettings = false, int cacheDurationMinutes = DEFAULT_CACHE_DURATION_MINUTES)
		{
			_connectionString = connectionString;
			_dbType = dbType;
			_isApplicationSettings = isApplicationSettings;
			_cacheDurationMinutes = cacheDurationMinutes;
		}

		/// <summary>
		/// Builds the configuration provider
		/// </summary>
		public IConfigurationProvider Build(IConfigurationBuilder builder)
		{
			return new EntityFrameworkConfigurationProvider(_connectionString, _dbType, TimeSpan.FromMinutes(_cacheDurationMinutes), _isApplicationSettings);
		}
	}
}
