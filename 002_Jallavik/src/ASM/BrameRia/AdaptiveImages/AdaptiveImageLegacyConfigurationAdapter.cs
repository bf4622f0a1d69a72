using System;
using System.Collections.Generic;
using System.Configuration;
using Jallavik.Cms;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.ASM.BrameRia.AdaptiveImages
{
	/// <summary>
	/// Moves settings and breakpoints from the legacy configuration section into the database.
	/// </summary>
	internal class AdaptiveImageLegacyConfigurationAdapter
	{
		private const string ConfigurationSectionName = "AdaptiveImageProcessorConfig";
		protected AdaptiveImageConfig AdaptiveImageConfig { get; set; }

		/// <summary>
		/// Reads the section from the application configuration; a missing or differently typed
		/// section becomes null and is rejected below.
		/// </summary>
		public AdaptiveImageLegacyConfigurationAdapter() : this(ConfigurationManager.GetSection(ConfigurationSectionName) as AdaptiveImageConfig)
		{
		}

		public AdaptiveImageLegacyConfigurationAdapter(AdaptiveImageConfig config)
		{
			if (config == null)
			{
				// The processor catches this type separately, logs it and keeps running without
				// migrated settings.
				throw new MissingAdaptiveImageProcessConfigException("config");
			}

			AdaptiveImageConfig = config;
		}

		/// <summary>
		/// Gets <see cref="AdaptiveImageSettingData"/> derived from legacy web.config markup.
		/// </summary>
		/// <param name="config">An AdaptiveImageConfig section found in web.config.</param>
		/// <returns>AdaptiveImageSettingData derived from the legacy markup.</returns>
		public AdaptiveImageSettingData GetAdaptiveImageSettings(AdaptiveImageConfig config)
		{
			var settings = new AdaptiveImageSettingData();

			settings.ImageSizeThresholdKB = config.ImageSizeThresholdKB;
			settings.Level1CacheSize = config.Level1CacheSize;
			settings.Level2CacheSize = config.Level2CacheSize;
			settings.Level2CacheItemThresholdKB = config.Level2CacheItemThresholdKB;
			settings.EnableL2Caching = config.EnableL2Caching;
			settings.DirectAccessQueryString = config.DirectAccessQueryString;

			// Defensive - in case of a malformed config section, IncludePath instances could be missing.
			settings.IncludePathList = new List<string>();
			// Only real include paths are copied, so an empty list means no image is treated as
			// managed.
			if (config.IncludePathList != null)
			{
				foreach (IncludePath path in config.IncludePathList)
				{
					settings.IncludePathList.Add(path.Path);
				}
			}

			return settings;
		}

		/// <summary>
		/// Gets a list of <see cref="DeviceBreakpointData"/> derived from legacy <see cref="AdaptiveImageConfig"/> 
		/// web.config markup.
		/// </summary>
		/// <param name="config">An <see cref="AdaptiveImageConfig"/> section found in web.config.</param>
		/// <returns>A list of <see cref="DeviceBreakpointData"/> derived from the legacy markup.</returns>
		public List<DeviceBreakpointData> GetBreakpoints(AdaptiveImageConfig config)
		{
			var breakpoints = new List<DeviceBreakpointData>();
			if (config.ImageResConfigs != null)
			{
				DeviceBreakpointData breakpoint;
				foreach (ImageResConfigElement element in config.ImageResConfigs)
				{
					breakpoint = new DeviceBreakpointData();
					breakpoint.Name = element.TypeID;
					breakpoint.FileLabel = element.TypeID;
					// Labels each migrated breakpoint so it can be told apart from breakpoints
					// created in the CMS.
					breakpoint.Description = "Upgraded from web.config";
					breakpoint.Height = element.MaxHeight;
					breakpoint.Width = element.MaxWidth;
					// Legacy entries had a single size, so the same width, height and label go to
					// both the breakpoint and its image size data.
					breakpoint.AdaptiveImageData = new DeviceBreakpointImageSizeData();
					breakpoint.AdaptiveImageData.FileLabel = element.TypeID;
					breakpoint.AdaptiveImageData.Width = element.MaxWidth;
					breakpoint.AdaptiveImageData.Height = element.MaxHeight;
					breakpoints.Add(breakpoint);
				}
			}

			return breakpoints;
		}

		/// <summary>
		/// Upgrades AdaptiveImageProcessor or other stateful settings.
		/// Settings upgrade comprises AdaptiveImageSetting, including 
		/// ImageSizeThresholdKB, Level1CacheSize, Level2CacheSize, Level2CacheItemThresholdKB, 
		/// EnableL2Caching, DirectAccessQueryString, and IncludePathList. 
		/// Breakpoints were stored as ImageResConfig and are now agnostic of thumbnail resolution.
		/// </summary>
		public void MigrateLegacyAdaptiveImageSettings()
		{
			// Tracks how far the migration got, so the wrapped exception reports the step that
			// failed.
			AdaptiveImageSettingMigrationStage currentStage = AdaptiveImageSettingMigrationStage.Startup;
			try
			{
				// get defaults in case something has interfered with upgrades
				IAdaptiveImageSetting settingsProvider = ObjectFactory.Get<IAdaptiveImageSetting>();
				currentStage = AdaptiveImageSettingMigrationStage.ReadSettings;
				AdaptiveImageSettingData newSettings = settingsProvider.GetSettings() ?? new AdaptiveImageSettingData();

				// overwrite defaults with old stuff
				currentStage = AdaptiveImageSettingMigrationStage.ReadLegacySettings;
				AdaptiveImageSettingData settingsData = GetAdaptiveImageSettings(AdaptiveImageConfig);

				// save updated version
				currentStage = AdaptiveImageSettingMigrationStage.SaveSettings;
				// Reuses the stored record's Id when there is one, so the save updates that row
				// instead of adding a second settings row.
				settingsData.Id = (newSettings.Id > 0) ? newSettings.Id : 0;
				settingsProvider.SaveSettings(settingsData);

				// A section with only the single "initData" entry is left out, so breakpoints
				// already in the database are kept.
				if (AdaptiveImageConfig.ImageResConfigs.Count != 1 || 
					AdaptiveImageConfig.ImageResConfigs[0].TypeID != "initData")
				{
					// remove defaults before saving upgraded versions
					currentStage = AdaptiveImageSettingMigrationStage.ClearBreakpoints;
					IDeviceBreakpointManager breakPoints = ObjectFactory.Get<IDeviceBreakpointManager>();
					// Every existing breakpoint is deleted before the legacy ones are added, so
					// the two sets are never mixed.
					breakPoints.GetList(new DeviceBreakpointCriteria()).ForEach(delegate(DeviceBreakpointData upgradeBreakpoint)
						{
							breakPoints.Delete(upgradeBreakpoint.Id);
						});

					// Legacy breakpoints didn't have a separate stage, but the cache required a file label, so we set it.
					currentStage = AdaptiveImageSettingMigrationStage.SaveBreakpoints;
					GetBreakpoints(AdaptiveImageConfig).ForEach(delegate(DeviceBreakpointData legacyBreakpoint)
					{
						breakPoints.Add(legacyBreakpoint);
					});
				}
			}
			catch (Exception ex)
			{
				// Every failure is wrapped with its stage; the caller logs it and does not
				// rethrow.
				throw new AdaptiveImageSettingMigrationException(currentStage, ex);
			}
		}
	}
}
