using System;
using System.Collections;
using System.Collections.Specialized;
using System.Configuration;
namespace Jallavik.FileSync.Common.DataConfiguration
{
   /// <summary>
   /// Represents the configuration for a single data connection that implements the required framework.
   /// </summary>
    [Serializable]
   public sealed class SiteDbSettings : ConfigurationElement
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="SiteDbSettings" /> class.
      /// </summary>
      public SiteDbSettings()
      {
         // Every property is built per instance rather than statically, because unrecognized
         // attributes found while reading are added to this instance's own property collection and
         // must not leak into other sites.
         _propName = new ConfigurationProperty(
             "name", typeof(string), null, ConfigurationPropertyOptions.IsKey);
         _propConnectionString = new ConfigurationProperty(
             "connectionstring", typeof(string), null, ConfigurationPropertyOptions.None);
         _propType = new ConfigurationProperty(
             "type", typeof(string), null, ConfigurationPropertyOptions.None);
         _propSitePath = new ConfigurationProperty(
             "sitepath", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propActive = new ConfigurationProperty(
           "active", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propConfigDir = new ConfigurationProperty(
           "confdir", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propSitePhysicalPath = new ConfigurationProperty(
           "physicalpath", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propPubCatalog = new ConfigurationProperty(
           "publishcatalog", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propPrivCatalog = new ConfigurationProperty(
           "privatecatalog", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propCustomDirs = new ConfigurationProperty(
           "customdirs", typeof(string), null, ConfigurationPropertyOptions.None);
         // This property gets no setter or getter here, but it is still registered below so the
         // attribute is recognized when read and written out again.
         _propCustomDirsExpa = new ConfigurationProperty(
           "customdirsexpa", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propExcludeExts = new ConfigurationProperty(
           "excludeexts", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propAssetLoc = new ConfigurationProperty(
           "assetloc", typeof(string), null, ConfigurationPropertyOptions.None);
          _propAssetLibraryLoc = new ConfigurationProperty(
            "assetlibraryloc", typeof(string), null, ConfigurationPropertyOptions.None);
          _propPrivateAssetLoc = new ConfigurationProperty(
            "privateassetloc", typeof(string), null, ConfigurationPropertyOptions.None);
          _propUploadedFilesLoc = new ConfigurationProperty(
            "uploadedfilesloc", typeof(string), null, ConfigurationPropertyOptions.None);
         _propUploadedImagesLoc = new ConfigurationProperty(
           "uploadedimagesloc", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propSMTPServer = new ConfigurationProperty(
           "smtpserver", typeof(string), null, ConfigurationPropertyOptions.None);
         // The property is declared as int with no default value, so the int getter below depends
         // on the framework's default for a missing attribute.
         _propSMTPPort = new ConfigurationProperty(
           "smtpport", typeof(int), null, ConfigurationPropertyOptions.None);
         _propSMTPUsername = new ConfigurationProperty(
           "smtpusername", typeof(string), null, ConfigurationPropertyOptions.None);
         _propSMTPPassword = new ConfigurationProperty(
           "smtppassword", typeof(string), null, ConfigurationPropertyOptions.None);
         //NOTE: Add new here, also add to auto-loader of properties
         _propWebConfigSitePath = new ConfigurationProperty(
           "webconfigsitepath", typeof(string), null, ConfigurationPropertyOptions.None);
          _propSiteId = new ConfigurationProperty(
            "siteid", typeof(string), null, ConfigurationPropertyOptions.None);
         _propUniqueId = new ConfigurationProperty(
           "uniqueid", typeof(string), null, ConfigurationPropertyOptions.None);
         _propVersion = new ConfigurationProperty(
           "version", typeof(string), null, ConfigurationPropertyOptions.None);
         _propVersionInstallBuild = new ConfigurationProperty(
           "versionInstallBuild", typeof(string), null, ConfigurationPropertyOptions.None);
         // Both load-balancing values are ints while most other settings are plain strings.
         _propLoadBalanced = new ConfigurationProperty("loadbalanced", typeof(int), null, ConfigurationPropertyOptions.None);
         _propESyncLoadBalanced = new ConfigurationProperty("esyncloadbalanced", typeof(int), null, ConfigurationPropertyOptions.None);
         // This is the only Boolean property, and its attribute name is mixed case; configuration
         // attribute names are matched by exact case, so "enablesyncqueue" would arrive as an
         // unrecognized attribute instead.
         _enableSyncQueue = new ConfigurationProperty("EnableSyncQueue", typeof(Boolean), null, ConfigurationPropertyOptions.None);
         //create the collection
         _properties = new ConfigurationPropertyCollection();
         // Every property created above has to be added here as well, or the framework treats its
         // attribute as unrecognized and hands it to OnDeserializeUnrecognizedAttribute as a
         // string.
         _properties.Add(_propName);
         _properties.Add(_propConnectionString);
         _properties.Add(_propType);
         _properties.Add(_propSitePath);
         _properties.Add(_propActive);
         _properties.Add(_propConfigDir);
         _properties.Add(_propSitePhysicalPath);
         _properties.Add(_propPubCatalog);
         _properties.Add(_propPrivCatalog);
         _properties.Add(_propCustomDirs);
         _properties.Add(_propCustomDirsExpa);
         _properties.Add(_propExcludeExts);
         _properties.Add(_propAssetLoc);
         _properties.Add(_propAssetLibraryLoc);
         _properties.Add(_propPrivateAssetLoc);
         _properties.Add(_propUploadedFilesLoc);
         _properties.Add(_propUploadedImagesLoc);
         _properties.Add(_propSMTPServer);
         _properties.Add(_propSMTPPort);
         _properties.Add(_propSMTPUsername);
         _properties.Add(_propSMTPPassword);
         _properties.Add(_propWebConfigSitePath);
         _properties.Add(_propVersion);
         _properties.Add(_propVersionInstallBuild);
         _properties.Add(_propSiteId);
         _properties.Add(_propUniqueId);
         _properties.Add(_propLoadBalanced);
         _properties.Add(_propESyncLoadBalanced);
         _properties.Add(_enableSyncQueue);
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="SiteDbSettings" /> class.
      /// </summary>
      /// <param name="name">The name.</param>
      /// <param name="sitepath">The site path.</param>
      /// <remarks>This is the easiest way to create one of these settings, as it does not require a
      /// connection string, or other pre-filled data.</remarks>
      public SiteDbSettings(string name, string sitepath)
         : this()
      {
         // These go through the property setters, so they land in the same ConfigurationProperty
         // storage that deserialization fills.
         Name = name;
         SitePath = sitepath;
      }

      /// <summary>
      /// The name of the setting.
      /// </summary>
      [ConfigurationProperty("name")]
      public string Name
      {
         get
         {
            return (string)base[_propName];
         }
         set
         {
            base[_propName] = value;
         }
      }

      /// <summary>
      /// The connection string.
      /// </summary>
      [ConfigurationProperty("connectionstring")]
      public string ConnectionString
      {
         get
         {
            return (string)base[_propConnectionString];
         }
         set
         {
            base[_propConnectionString] = value;
         }
      }

      /// <summary>
      /// The framework type that will be used for the tables defined.
      /// </summary>
      [ConfigurationProperty("type")]
      public string Type
      {
         get
         {
            return (string)base[_propType];
         }
         set
         {
            base[_propType] = value;
         }
      }

      /// <summary>
      /// The mapped site's entry (meaning domain/path that is valid).
      /// </summary>
      [ConfigurationProperty("sitepath")]
      public string SitePath
      {
         get
         {
            return (string)base[_propSitePath];
         }
         set
         {
            base[_propSitePath] = value;
         }
      }

      /// <summary>
      /// Expecting "yes" or "no" as only valid values.
      /// </summary>
      [ConfigurationProperty("active")]
      public string Active
      {
         get
         {
            return (String)base[_propActive];
         }
         set
         {
            base[_propActive] = value;
         }
      }

      /// <summary>
      /// The version of the CMS running at this location.
      /// </summary>
      [ConfigurationProperty("version")]
      public string Version
      {
         get
         {
            return (string)base[_propVersion];
         }
         set
         {
            base[_propVersion] = value;
         }
      }

      /// <summary>
      /// VersionInstallBuild
      /// </summary>
      [ConfigurationProperty("versionInstallBuild")]
      public string VersionInstallBuild
      {
         get
         {
            return (string)base[_propVersionInstallBuild];
         }
         set
         {
            base[_propVersionInstallBuild] = value;
         }
      }

      /// <summary>
      /// LoadBalance Port
      /// </summary>
      [ConfigurationProperty("loadbalanced")]
      public int LoadBalanced
      {
         get
         {
            return (int)base[_propLoadBalanced];
         }
         set
         {
            base[_propLoadBalanced] = value;
         }
      }

      /// <summary>
      /// LoadBalance Port
      /// </summary>
      [ConfigurationProperty("esyncloadbalanced")]
      public int ESyncLoadBalanced
      {
         get
         {
            // A missing property name returns 0 rather than throwing an exception. The Properties
            // override used for this check first runs UpdatePropertyCollection.
            if (!base.Properties.Contains(_propESyncLoadBalanced.Name))
               return 0;
            return (int)base[_propESyncLoadBalanced];
         }
         set
         {
            // A set is dropped without any error when the property is not registered.
            if (!base.Properties.Contains(_propESyncLoadBalanced.Name))
               return;
            base[_propESyncLoadBalanced] = value;
         }
      }

      /// <summary>
      /// Enables use of the Sync Queue (ESYNC v2).
      /// </summary>
      [ConfigurationProperty("EnableSyncQueue")]
      public Boolean EnableSyncQueue
      {
         get { return (Boolean)base[_enableSyncQueue]; }
         set { base[_enableSyncQueue] = value; }
      }

      /// <summary>
      /// The directory that the client (CMS 5.5+) will use to place the ekfilesync.config file into.
      /// </summary>
      [ConfigurationProperty("confdir")]
      public string ConfigDir
      {
         get
         {
            return (string)base[_propConfigDir];
         }
         set
         {
            base[_propConfigDir] = value;
         }
      }

      /// <summary>
      /// The physical path of the site directory, NOT IIS PATH!
      /// </summary>
      [ConfigurationProperty("physicalpath")]
      public string PhysicalPath
      {
         get
         {
         return (string)base[_propSitePhysicalPath];
         }
         set
         {
         base[_propSitePhysicalPath] = value;
         }
      }

      /// <summary>
      /// The name of the publish catalog to publish into.
      /// </summary>
      [ConfigurationProperty("publishcatalog")]
      public string PublishCatalog
      {
         get
         {
         return (string)base[_propPubCatalog];
         }
         set
         {
         base[_propPubCatalog] = value;
         }
      }

      /// <summary>
      /// The name of the private catalog to publish into.
      /// </summary>
      [ConfigurationProperty("privatecatalog")]
      public string PrivateCatalog
      {
         get
         {
         return (string)base[_propPrivCatalog];
         }
         set
         {
         base[_propPrivCatalog] = value;
         }
      }

      /// <summary>
      /// The asset location (either website/assets or website/workarea/Assets)
      /// </summary>
      [ConfigurationProperty("assetloc")]
      public string AssetLocation
      {
         get
         {
         return (string)base[_propAssetLoc];
         }
         set
         {
         base[_propAssetLoc] = value;
         }
      }
      /// <summary>
      /// The assetlibrary location (either uploadfiles/assetlibrary or workarea/uploadfiles/assetlibrary)
      /// </summary>
      [ConfigurationProperty("assetlibraryloc")]
      public string AssetLibraryLocation
      {
         get
         {
            return (string)base[_propAssetLibraryLoc];
         }
         set
         {
            base[_propAssetLibraryLoc] = value;
         }
      }

      /// <summary>
      /// The private asset location.
      /// </summary>
      [ConfigurationProperty("privateassetloc")]
      public string PrivateAssetLocation
      {
         get
         {
         return (string)base[_propPrivateAssetLoc];
         }
         set
         {
         base[_propPrivateAssetLoc] = value;
         }
      }

      /// <summary>
      /// the upload files location.
      /// </summary>
      [ConfigurationProperty("uploadedfilesloc")]
      public string UploadedFilesLoc
      {
         get
         {
         return (string)base[_propUploadedFilesLoc];
         }
         set
         {
         base[_propUploadedFilesLoc] = value;
         }
      }

      /// <summary>
      /// the uploaded images directory.
      /// </summary>
      [ConfigurationProperty("uploadedimagesloc")]
      public string UploadedImagesLoc
      {
         get
         {
         return (string)base[_propUploadedImagesLoc];
         }
         set
         {
         base[_propUploadedImagesLoc] = value;
         }
      }

      /// <summary>
      /// SMTP Host
      /// </summary>
      [ConfigurationProperty("smtpserver")]
      public string SMTPServer
      {
         get
         {
         return (string)base[_propSMTPServer];
         }
         set
         {
         base[_propSMTPServer] = value;
         }
      }

      /// <summary>
      /// SMTP Port
      /// </summary>
      [ConfigurationProperty("smtpport")]
      public int SMTPPort
      {
         get
         {
         return (int)base[_propSMTPPort];
         }
         set
         {
         base[_propSMTPPort] = value;
         }
      }

      /// <summary>
      /// SMTP UserName
      /// </summary>
      [ConfigurationProperty("smtpusername")]
      public string SMTPUsername
      {
         get
         {
         return (string)base[_propSMTPUsername];
         }
         set
         {
         base[_propSMTPUsername] = value;
         }
      }
      /// <summary>
      /// SMTP password
      /// </summary>
      [ConfigurationProperty("smtppassword")]
      public string SMTPPassword
      {
         get
         {
         return (string)base[_propSMTPPassword];
         }
         set
         {
         base[_propSMTPPassword] = value;
         }
      }

      /// <summary>
      /// WebConfigSitePath
      /// </summary>   
      [ConfigurationProperty("webconfigsitepath")]
      public string WebConfigSitePath
      {
         get
         {
            return (string)base[_propWebConfigSitePath];
         }
         set
         {
            base[_propWebConfigSitePath] = value;
         }
      }

      /// <summary>
      /// id of the site
      /// </summary>   
      [ConfigurationProperty("siteid")]
      public string SiteId
      {
        get
        {
          return (string)base[_propSiteId];
        }
        set
        {
          base[_propSiteId] = value;
        }
      }

      /// <summary>
      /// unique id of customer
      /// </summary>   
      [ConfigurationProperty("uniqueid")]
      public string UniqueId
      {
         get
         {
            return (string)base[_propUniqueId];
         }
         set
         {
            base[_propUniqueId] = value;
         }
      }

      /// <summary>
      /// Simplification for the rest of the applications.
      /// </summary>
      public NameValueCollection Parameters
      {
         get
         {
            // The collection is built only once, with double-checked locking on the instance.
            // After that, reads and OnDeserializeUnrecognizedAttribute both work on this same
            // cached collection.
            if (null == _propertyNames)
            {
               lock (this)
               {
                  if (null == _propertyNames)
                  {
                     // Keys are compared with a case-sensitive culture-invariant comparer, so
                     // "Foo" and "foo" are kept as two separate parameters.
                     _propertyNames = new NameValueCollection(StringComparer.InvariantCulture);
                     foreach (ConfigurationProperty cp in _properties)
                     {
                        //bypass internals
                        if ("name" != cp.Name && "connectionstring" != cp.Name
                            && "type" != cp.Name && "sitepath" != cp.Name
						    && "settings" != cp.Name && "confdir" != cp.Name
						    && "physicalpath" != cp.Name && "publishcatalog" != cp.Name
						    && "privatecatalog" != cp.Name && "customdirs" != cp.Name
						    && "excludeexts" != cp.Name && "assetloc" != cp.Name
						    && "privateassetloc" != cp.Name && "uploadedfilesloc" != cp.Name
						    && "uploadedimagesloc" != cp.Name && "smtpserver" != cp.Name
						    && "smtpport" != cp.Name && "smtpusername" != cp.Name
						    && "smtppassword" != cp.Name && "webconfigsitepath" != cp.Name
                            && "siteid" != cp.Name && "uniqueid" != cp.Name
                            && "loadbalanced" != cp.Name && "esyncloadbalanced" != cp.Name
                            && "EnableSyncQueue" != cp.Name
                            )
						{
							// Every property that gets past the filter is cast to string. Typed
							// properties (loadbalanced, esyncloadbalanced, EnableSyncQueue) are
							// excluded above because they are not strings, and "active",
							// "version", "versionInstallBuild", "customdirsexpa" and
							// "assetlibraryloc" also pass the filter and end up among the
							// parameters.
							_propertyNames.Add(cp.Name, (string)this[cp]);
						}
                     }
                  }
               }
            }

            return _propertyNames;
         }
      }

      /// <summary>
      /// Called by ConfigurationCollection properties to gain access to property name lookup.
      /// </summary>
      protected override ConfigurationPropertyCollection Properties
      {
         get
         {
            // The collection is reconciled with Parameters on every access, so edits made to
            // Parameters appear in the properties that the framework reads and writes.
            UpdatePropertyCollection();
            return _properties;
         }
      }

      /// <summary>
      /// Ensures all properties are up to date with respect to elements in the configuration file that might not actually test as part of the ConfigurationCollection Properties.
      /// During handling of the OnDeserializeUnrecognizedAttribute event, we add custom properties from the configuration file into the ConfigurationPropertyCollection.
      /// Therefore, we need to check those custom properties against the properties collection, and make adjustments so that there += no conflicts when writing the property values out.
      /// </summary>
      /// <returns>A value indicating whether the properties collection changed as a result of calling this method.</returns>
      internal bool UpdatePropertyCollection()
      {
         // UpdatePropertyCollection does nothing until Parameters has been built once. It removes
         // dynamic properties that are no longer in Parameters, then adds or updates the ones that
         // are, and returns true when anything changed.
         bool dirty = false;
         ArrayList markedForDeletion = null;
         if (null != _propertyNames)
         {
            //step 1: remove all existing properties (except the name and connectionstring and type and sitepath!) that are not in the _propertyNames dictionary
            foreach (ConfigurationProperty current in _properties)
            {
               // Step 1, remove all properties except for the name and the connectionstring, type and sitepath.
               if (current.Name != "name" && current.Name != "connectionstring" && current.Name != "type" && current.Name != "sitepath" &&
					current.Name != "active" &&
                    current.Name != "version" && current.Name != "versionInstallBuild" &&
                    current.Name != "confdir" && current.Name != "physicalpath" &&
                    current.Name != "publishcatalog" && current.Name != "privatecatalog" &&
                    current.Name != "customdirs" && current.Name != "excludeexts" &&
                    current.Name != "assetloc" && current.Name != "privateassetloc" &&
                    current.Name != "uploadedfilesloc" && current.Name != "smtpserver" &&
                    current.Name != "smtpport" && current.Name != "uploadedimagesloc" &&
                    current.Name != "smtpusername" && current.Name != "smtppassword" &&
                    current.Name != "webconfigsitepath" && current.Name != "siteid" &&
                    current.Name != "uniqueid" &&
                    current.Name != "loadbalanced" && current.Name != "esyncloadbalanced" &&
                    current.Name != "EnableSyncQueue" &&
                    null == _propertyNames.Get(current.Name))
               {
                  // Step 2, identify the ones that need to be removed.
                  if (null == markedForDeletion)
                  {
                     // Names are gathered first and removed afterwards, because removing entries
                     // while enumerating _properties would invalidate the enumerator.
                     markedForDeletion = new ArrayList();
                  }

                  markedForDeletion.Add(current.Name);

                  // Mark as dirty.
                  dirty = true;
               }
            }

            // Step 3, go through our list of items to remove, and remove them.
            if (null != markedForDeletion)
            {
               foreach (string s in markedForDeletion)
               {
                  // Only names that are neither in the fixed list above nor in Parameters get
                  // removed. This list differs from the one in Parameters: here "active",
                  // "version" and "versionInstallBuild" are protected, and typed properties such
                  // as loadbalanced are protected in both.
                  _properties.Remove(s);
               }
            }

            //step 4: go through _propertyNames dictionary and ensure all those values are up to date
            foreach (string s in _propertyNames)
            {
               string newval = _propertyNames[s];
               // GetProperty returns null both for a missing property and for a null value, and
               // either case causes a write. The string cast in GetProperty assumes every name in
               // Parameters maps to a string property.
               string current = GetProperty(s);
               if (null == current || newval != current)
               {
                  // A name that is unknown here is added as a new string property, so parameters
                  // created in code get written out as attributes.
                  SetProperty(s, newval);
                  dirty = true;
               }
            }
         }
         return dirty;
      }
      /// <summary>
      /// Returns a named property, or null if it does not exist.
      /// </summary>
      private string GetProperty(string name)
      {
         if (_properties.Contains(name))
         {
            ConfigurationProperty prop = _properties[name];
            if (null != prop)
            {
               return (string)this[prop];
            }
         }
         return null;
      }

      /// <summary>
      /// Sets a named property and returns true if the action occurred, or false if the property does not exist in the configuration file.
      /// </summary>
      private bool SetProperty(string name, string value)
      {
         ConfigurationProperty config = null;
         if (_properties.Contains(name))
         {
            config = _properties[name];
         }
         else
         {
            // A property created at runtime is a plain, non-key string with no default value.
            config = new ConfigurationProperty(name, typeof(string), null);
            _properties.Add(config);
         }

         if (null != config)
         {
            this[config] = value;
            return true;
         }

         return false;
      }

      /// <summary>
      /// Overridden to also report changes made to the dynamically discovered properties.
      /// </summary>
      protected override bool IsModified()
      {
         // Reconciliation runs before the base check, so a change made only through Parameters
         // still marks the element as modified and gets saved.
         return (UpdatePropertyCollection() || base.IsModified());
      }

      /// <summary>
      /// Overidden to dynamically discover value pairs in ConfigurationProperty
      /// </summary>
      /// <param name="name">Name of the unrecognized attribute.</param>
      /// <param name="value">Value of the unrecognized attribute.</param>
      /// <returns>true when an unknown attribute is encountered while deserializing.</returns>
      protected override bool OnDeserializeUnrecognizedAttribute(string name, string value)
      {
         // Returning true accepts any extra attribute rather than throwing an error. The attribute
         // is kept as a string property and mirrored into Parameters so that it is written back
         // out on save.
         ConfigurationProperty prop = new ConfigurationProperty(name, typeof(string), value);
         _properties.Add(prop);
         this[prop] = value;
         // Calling Parameters here builds the cache from whatever properties exist at this point
         // and then adds this name, so attributes read later are added to the same cache.
         Parameters[name] = value;
         return true;
      }

      #region Members
      // Private members

      // The PropertyNames dictionary includes properties of the NameValue set.
      private NameValueCollection _propertyNames = null;

      // The Collection of properties.
      private readonly ConfigurationPropertyCollection _properties;

      // Each of the known defined property items.
      private readonly ConfigurationProperty _propName;
      /// <summary>
      /// Every field here is readonly and is assigned in the constructor; a new setting needs a
      /// field, a constructor entry, an Add call, and an entry in the filter lists.
      /// </summary>
      private readonly ConfigurationProperty _propConnectionString;
      private readonly ConfigurationProperty _propType;
      private readonly ConfigurationProperty _propSitePath;
      private readonly ConfigurationProperty _propActive;
      private readonly ConfigurationProperty _propVersion;
      private readonly ConfigurationProperty _propVersionInstallBuild;
      private readonly ConfigurationProperty _propLoadBalanced;
      private readonly ConfigurationProperty _propESyncLoadBalanced;
      private readonly ConfigurationProperty _propConfigDir;
      private readonly ConfigurationProperty _propSitePhysicalPath;
      private readonly ConfigurationProperty _propPubCatalog;
      private readonly ConfigurationProperty _propPrivCatalog;
      private readonly ConfigurationProperty _propCustomDirs;
      private readonly ConfigurationProperty _propCustomDirsExpa;
      private readonly ConfigurationProperty _propExcludeExts;
      private readonly ConfigurationProperty _propAssetLoc;
      private readonly ConfigurationProperty _propAssetLibraryLoc;
      private readonly ConfigurationProperty _propPrivateAssetLoc;
      private readonly ConfigurationProperty _propUploadedFilesLoc;
      private readonly ConfigurationProperty _propUploadedImagesLoc;
      private readonly ConfigurationProperty _propSMTPServer;
      private readonly ConfigurationProperty _propSMTPPort;
      private readonly ConfigurationProperty _propSMTPUsername;
      private readonly ConfigurationProperty _propSMTPPassword;
      private readonly ConfigurationProperty _propWebConfigSitePath;
      private readonly ConfigurationProperty _propUniqueId;
      private readonly ConfigurationProperty _propSiteId;
      private readonly ConfigurationProperty _enableSyncQueue;
      #endregion
   }

   /// <summary>
   /// The collection of Site DB Settings structures found in an approriate ConfigurationSection
   /// </summary>
   [Serializable]
   [ConfigurationCollection(typeof(SiteDbSettings))]
   public sealed class SiteDbSettingsCollection : ConfigurationElementCollection
   {
      private static readonly ConfigurationProperty _propSiteDbSettings;
      private static ConfigurationPropertyCollection _properties;

      /// <summary>
      /// The collection uses one static property, with a null name and IsDefaultCollection, so its
      /// child elements are read directly inside the section element.
      /// </summary>
      static SiteDbSettingsCollection()
      {
         // Property initialization
         _propSiteDbSettings = new ConfigurationProperty(null,
                                                        typeof(SiteDbSettingsCollection),
                                                        null,
                                                        ConfigurationPropertyOptions.IsDefaultCollection);

         _properties = new ConfigurationPropertyCollection();
         _properties.Add(_propSiteDbSettings);
      }

      /// <summary>
      /// Indexer to return specific configuration element based on index value.
      /// </summary>
      public SiteDbSettings this[int index]
      {
         get
         {
            return (SiteDbSettings)BaseGet( index );
         }
         set
         {
            // When an element already exists at the index, it is replaced rather than shifted
            // down.
            if( BaseGet( index ) != null )
            {
               BaseRemoveAt( index );
            }
            BaseAdd( index, value );
         }
      }

      /// <summary>
      /// Adds an instance of SiteDbSettings to this collection.
      /// </summary>
      /// <param name="siteDb"></param>
      public void Add(SiteDbSettings siteDb)
      {
         if (null != siteDb)
         {
            // The element is reconciled before it is added, so Parameters set in code become real
            // properties before the collection takes ownership of the element.
            siteDb.UpdatePropertyCollection();
            base.BaseAdd(siteDb);
         }
      }

      /// <summary>
      /// Resets the state of this collection.
      /// </summary>
      public void Clear()
      {
         base.BaseClear();
      }

      /// <summary>
      /// Removes a point from the collection, using the key specified.
      /// </summary>
      /// <param name="name">Configuration name that will be removed.</param>
      public void Remove(string name)
      {
         base.BaseRemove(name);
      }

      /// <summary>
      /// Overridden CreateNewElement to create a new default instance of the element.
      /// </summary>
      protected override ConfigurationElement CreateNewElement()
      {
         return new SiteDbSettings();
      }

      /// <summary>
      /// Overridden GetElementKey to define the key value.
      /// </summary>
      protected override object GetElementKey(ConfigurationElement element)
      {
         // The key is Name, and SitePath is used when Name is null or empty. Two unnamed entries
         // with the same SitePath produce the same key.
         string key = ((SiteDbSettings)element).Name;
         if ((null == key) || (0 == key.Length))
            key = ((SiteDbSettings)element).SitePath;
         return key;
      }
   }

   /// <summary>
   /// A configuration section handler for reading and writting the SiteDbSettingsCollection object
   /// </summary>
   [Serializable]
   public sealed class SiteDbStringSection : ConfigurationSection
   {
      //These are internal semantics, these can be renamed safely.
      private static readonly ConfigurationProperty _propSiteDbStrings;
      private static ConfigurationPropertyCollection _properties;

      /// <summary>
      /// The "siteDbStrings" name must match the element name used in the configuration file.
      /// </summary>
      static SiteDbStringSection()
      {
         // Property initialization
         _propSiteDbStrings = new ConfigurationProperty( "siteDbStrings",
                                                        typeof(SiteDbSettingsCollection),
                                                        null,
                                                        ConfigurationPropertyOptions.None);

         _properties = new ConfigurationPropertyCollection();
         _properties.Add(_propSiteDbStrings);
      }

      /// <summary>
      /// Returns a collection of all Sites registered with the configuration.
      /// </summary>
      [ConfigurationProperty("siteDbStrings")]
      public SiteDbSettingsCollection SiteDbStrings
      {
         get
         {
            return (SiteDbSettingsCollection)base[_propSiteDbStrings];
         }
         set
         {
            base[_propSiteDbStrings] = value;
         }
      }
   }
}
