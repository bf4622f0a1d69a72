/*
 * Reads an adaptive image section from a .NET configuration file: resolution entries keyed by
 * TypeID, include-path entries keyed by Path, and scalar thresholds, cache sizes, an L2 caching
 * switch and a query-string name, each with a default. The two collection classes create their
 * element types and supply each entry's key. ImageResConfigList and IncludePathList copy those
 * collections into arrays on first read and keep the arrays on the section instance.
 */
using System;
using System.Configuration;
using System.Linq;

namespace Jallavik.ASM.BrameRia
{
	public class AdaptiveImageConfig : ConfigurationSection
	{
		private const string ResElementName = "ImageResConfigs";
		private const string IncudeElementName = "IncludePathList";
		[ConfigurationCollection(typeof(ImageResConfigElementCollection), AddItemName = "ImageResConfig")]
		[ConfigurationProperty(ResElementName)]
		public ImageResConfigElementCollection ImageResConfigs
		{
			get { return (ImageResConfigElementCollection)base[ResElementName]; }
		}

		[ConfigurationCollection(typeof(ImageResConfigElementCollection), AddItemName = "IncludePath")]
		[ConfigurationProperty(IncudeElementName)]
		public IncludePathCollection IncludePaths
		{
			get { return (IncludePathCollection)base[IncudeElementName]; }
		}

		private ImageResConfigElement[] _resconfigs;
		public ImageResConfigElement[] ImageResConfigList
		{
			get
			{
				// The copy happens only once, so later reads return the array built on the first
				// call.
				if (_resconfigs == null)
				{
					_resconfigs = new ImageResConfigElement[ImageResConfigs.Count];
					ImageResConfigs.CopyTo(_resconfigs, 0);
				}
				// Runs on every read and sorts ascending by MaxWidth, so entries with widths 1024,
				// 320 and 768 come back as 320, 768, 1024. OrderBy is stable, so entries with
				// equal widths keep their configuration order.
				_resconfigs = _resconfigs.OrderBy(x => x.MaxWidth).ToArray();
				return _resconfigs;
			}
		}

		private IncludePath[] _IncludePathList;
		public IncludePath[] IncludePathList
		{
			get
			{
				if (_IncludePathList == null)
				{
					_IncludePathList = new IncludePath[IncludePaths.Count];
					// CopyTo fills the array in collection order, which is the order the entries
					// appear in the section.
					IncludePaths.CopyTo(_IncludePathList, 0);
				}
				return _IncludePathList;
			}
		}

		/// <summary>
		/// The string default is converted to the property's type, long here, by the configuration
		/// system when the attribute is absent.
		/// </summary>
		[ConfigurationProperty("ImageSizeThresholdKB", DefaultValue = "100", IsRequired = false)]
		public long ImageSizeThresholdKB
		{
			get { return (long)this["ImageSizeThresholdKB"]; }
		}

		[ConfigurationProperty("CacheFolder", DefaultValue = "", IsRequired = false)]
		public string CacheFolder
		{
			get { return (string)this["CacheFolder"]; }
		}

		[ConfigurationProperty("Level1CacheSize", DefaultValue = "5000", IsRequired = false)]
		public int Level1CacheSize
		{
			get { return (int)this["Level1CacheSize"]; }
		}

		[ConfigurationProperty("Level2CacheSize", DefaultValue = "500", IsRequired = false)]
		public int Level2CacheSize
		{
			get { return (int)this["Level2CacheSize"]; }
		}

        [ConfigurationProperty("Level2CacheItemThresholdKB", DefaultValue = "256", IsRequired = false)]
        public int Level2CacheItemThresholdKB
        {
            get { return (int)this["Level2CacheItemThresholdKB"]; }
        }
		/// <summary>
		/// This default is a bool rather than a string, unlike the other defaults in the section.
		/// </summary>
		[ConfigurationProperty("EnableL2Caching", DefaultValue = true, IsRequired = false)]
		public bool EnableL2Caching
		{
			get { return (bool)this["EnableL2Caching"]; }
		}

		[ConfigurationProperty("DirectAccessQueryString", DefaultValue = "TargetTypeID", IsRequired = false)]
		public string DirectAccessQueryString
		{
			get { return (string)this["DirectAccessQueryString"]; }
		}
	}

	public class IncludePathCollection : ConfigurationElementCollection
	{
		public IncludePath this[int index]
		{
			get
			{
				return (IncludePath)BaseGet(index);
			}
		}

		protected override ConfigurationElement CreateNewElement()
		{
			return new IncludePath();
		}

		protected override object GetElementKey(ConfigurationElement element)
		{
			// Path is the key, so each include path identifies one entry in the collection.
			return ((IncludePath)element).Path;
		}
	}

	public class IncludePath : ConfigurationElement
	{
		[ConfigurationProperty("Path", IsRequired = true, IsKey = true)]
		public string Path
		{
			get
			{
				// A null stored value is returned as an empty string instead of null.
				return (string)(this["Path"] ?? "");
			}
		}
	}

	public class ImageResConfigElementCollection : ConfigurationElementCollection
	{
		public ImageResConfigElement this[int index]
		{
			get
			{
				return (ImageResConfigElement)BaseGet(index);
			}
		}

		protected override ConfigurationElement CreateNewElement()
		{
			return new ImageResConfigElement();
		}

		protected override object GetElementKey(ConfigurationElement element)
		{
			// TypeID is the key, so each resolution entry is identified by its TypeID.
			return ((ImageResConfigElement)element).TypeID;
		}
	}

	public class ImageResConfigElement : ConfigurationElement
	{
		[ConfigurationProperty("TypeID", IsRequired = true, IsKey = true)]
		public string TypeID
		{
			get
			{
				return (string)(this["TypeID"] ?? "");
			}
		}

		[ConfigurationProperty("MaxWidth", IsRequired = true, IsKey = false)]
		public int MaxWidth
		{
			get
			{
				// If the stored value is null, the getter returns -1 instead of failing the cast.
				return (int)(this["MaxWidth"] ?? -1);
			}
		}

		[ConfigurationProperty("MaxHeight", IsRequired = true, IsKey = false)]
		public int MaxHeight
		{
			get
			{
				return (int)(this["MaxHeight"] ?? -1);
			}
		}
	}
}
