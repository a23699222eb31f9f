using System;
using System.Collections.Generic;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using PELTENOR.Core.Configuration.Options;
using PELTENOR.Core.Data;
using PELTENOR.Data;
using PELTENOR.Data.ApplicationModels;
using System.Runtime.Caching;

namespace PELTENOR.Core.Configurations
{
	/// <summary>
	/// Configuration provider that loads settings from the database using Entity Framework and MemoryCache for caching
	/// </summary>
	public sealed class EntityFrameworkConfigurationProvider : ConfigurationProvider
	{
		private const string CACHE_KEY = "QW_SETTINGS";
		private static readonly MemoryCache Cache = MemoryCache.Default;

		private readonly SharedConfigConnectionsOptions _connections;
		private readonly TimeSpan _cacheDuration;
		/// <summary>
		/// Is this provider for application-specific settings (true) or global settings (false)?
		/// </summary>
		private readonly bool _isApplicationSettings;

		/// <summary>
		/// Initializes provider
		/// </summary>
		/// <param name="connectionString">Database connection string</param>
		/// <param name="dbType">Type of the database</param>
		/// <param name="cacheDuration">How long should settings be cached</param>
		/// <param name="isApplicationSettings">Is this provider for application-specific settings (true) or global settings (false)?</param>
		public EntityFrameworkConfigurationProvider(string connectionString, QWDbType dbType, TimeSpan cacheDuration, bool isApplicationSettings = false)
		{
			_cacheDuration = cacheDuration < TimeSpan.Zero ? TimeSpan.Zero : cacheDuration;
			_connections = new SharedConfigConnectionsOptions
			{
				QWDb = connectionString,
				DbType = dbType
			};
			_isApplicationSettings = isApplicationSettings;
		}

		public static void ClearSettingsCache()
		{
			Cache.Remove(CACHE_KEY);
		}

		/// <summary>
		/// Determines whether this configuration provider should write to the application settings database instead of the global settings database.
		/// This is used when <see cref="EntityFrameworkConfigurationExtensions.AddEntityFrameworkConfigurationForApplication"/> is called, ensuring that settings specific to a
		/// particular application are stored in its own database.
		/// </summary>
		/// <returns>
		/// True if this provider is configured for application-specific settings; otherwise, false indicating global settings.
		/// </returns>
		private bool IsProviderForApplicationSettings()
		{
			return _isApplicationSettings;
		}

		/// <summary>
		/// Sets the value for the specified key and saves it to the database
		/// </summary>
		/// <param name="key">The configuration key</param>
		/// <param name="value">The configuration value</param>
		public override void Set(string key, string? value)
		{
			// First update the in-memory configuration
			base.Set(key, value);

			// Also save to database
			if (IsProviderForApplicationSettings())
			{
				SetApplicationSetting(key, value);
			}
			else
			{
				SetGlobalSetting(key, value);
			}

			// Invalidate any cached settings
			if (_cacheDuration > TimeSpan.Zero)
			{
				Cache.Remove(CACHE_KEY);
			}
		}

		private void SetApplicationSetting(string key, string? value)
		{
			using (var context = QWDbContextFactory.CreateApplication(_connections.QWDb, useSharedCache: false))
			{
				var setting = context.Settings.Find(key);

				if (setting != null)
				{
					// Update existing setting
					setting.Value = value;
					context.Settings.Update(setting);
				}
				else
				{
					// Create new setting
					context.Settings.Add(new Setting { Name = key, Value = value });
				}

				context.SaveChanges();
			}
		}

		private void SetGlobalSetting(string key, string? value)
		{
			using (var context = QWDbContextFactory.Create(_connections, useSharedCache: false))
			{
				var setting = context.Settings.Find(key);
				if (setting != null)
				{
					// Update existing setting
					setting.Value = value;
					context.Settings.Update(setting);
				}
				else
				{
					// Create new setting
					context.Settings.Add(new PELTENOR.Data.Models.Setting { Name = key, Value = value });
				}

				context.SaveChanges();
			}
		}

		public override void Load()
		{
			// Try to get settings from cache first
			if (_cacheDuration > TimeSpan.Zero)
			{
				if (Cache.Get(CACHE_KEY) is Dictionary<string, string> cachedData)
				{
					Data = new Dictionary<string, string>(cachedData, StringComparer.OrdinalIgnoreCase);
					return;
				}
			}

			// Fetch from database
			var data = IsProviderForApplicationSettings() ? LoadApplicationSettings() : LoadGlobalSettings();

			// Set the configuration data
			Data = new Dictionary<string, string>(data, StringComparer.OrdinalIgnoreCase);

			// Cache the data if caching is enabled
			if (_cacheDuration > TimeSpan.Zero)
			{
				var cacheEntryOptions = new CacheItemPolicy
				{
					AbsoluteExpiration = DateTimeOffset.UtcNow.Add(_cacheDuration)
				};

				Cache.Set(CACHE_KEY, data, cacheEntryOptions);
			}
		}

		private Dictionary<string, string> LoadApplicationSettings()
		{
			var data = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			using (var context = QWDbContextFactory.CreateApplication(_connections.QWDb))
			{
				foreach (var setting in context.Settings)
				{
					data[setting.Name] = setting.Value;
				}
			}

			return data;
		}
		private Dictionary<string, string> LoadGlobalSettings()
		{
			var data = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			using (var context = QWDbContextFactory.Create(_connections))
			{
				foreach (var setting in context.Settings)
				{
					data[setting.Name] = setting.Value;
				}
			}

			return data;
		}
	}
}
