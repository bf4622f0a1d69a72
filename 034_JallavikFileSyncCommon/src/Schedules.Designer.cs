/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
[System.Xml.Serialization.XmlRootAttribute(Namespace = "", IsNullable = false)]
public partial class ScheduleInfo
{

    private string multiSiteFolderIdField;

    private string remoteSiteField;

    private string remoteUrlField;

    private string localSiteField;

    private string siteUrlField;

    private string remoteScheduleIdField;

    private string syncDirectionField;

    private string conflictPolicyField;

    private string firstWorkareaSyncField;

    private string firstTemplateSyncField;

    private string isDownloadUploadField;

    private ScheduleInfoFiles filesField;

    private ScheduleInfoLocalSiteConfigData localSiteConfigDataField;

    private ScheduleInfoRemoteSiteConfigData remoteSiteConfigDataField;

    private ScheduleInfoItem[] syncItemsField;

    private ScheduleInfoItem[] extendedSyncItemsField;

    private ScheduleInfoDirectories directoriesField;

    private ScheduleInfoScopeItem[] scopeItemsField;

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string RemoteSite
    {
        get
        {
            return this.remoteSiteField;
        }
        set
        {
            this.remoteSiteField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string RemoteUrl
    {
        get
        {
            return this.remoteUrlField;
        }
        set
        {
            this.remoteUrlField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string LocalSite
    {
        get
        {
            return this.localSiteField;
        }
        set
        {
            this.localSiteField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string SiteUrl
    {
        get
        {
            return this.siteUrlField;
        }
        set
        {
            this.siteUrlField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string RemoteScheduleId
    {
        get
        {
            return this.remoteScheduleIdField;
        }
        set
        {
            this.remoteScheduleIdField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string MultiSiteFolderId
    {
        get
        {
            return this.multiSiteFolderIdField;
        }
        set
        {
            this.multiSiteFolderIdField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string SyncDirection
    {
        get
        {
            return this.syncDirectionField;
        }
        set
        {
            this.syncDirectionField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string FirstWorkareaSync
    {
        get
        {
            return this.firstWorkareaSyncField;
        }
        set
        {
            this.firstWorkareaSyncField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string FirstTemplateSync
    {
        get
        {
            return this.firstTemplateSyncField;
        }
        set
        {
            this.firstTemplateSyncField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string IsDownloadUpload
    {
        get
        {
            return this.isDownloadUploadField;
        }
        set
        {
            this.isDownloadUploadField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string HasExtendedValue
    {
        get
        {
            return this.hasExtendedValue;
        }
        set
        {
            this.hasExtendedValue = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string ConflictPolicy
    {
        get
        {
            return this.conflictPolicyField;
        }
        set
        {
            this.conflictPolicyField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoLocalSiteConfigData LocalSiteConfigData
    {
        get
        {
            return this.localSiteConfigDataField;
        }
        set
        {
            this.localSiteConfigDataField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoRemoteSiteConfigData RemoteSiteConfigData
    {
        get
        {
            return this.remoteSiteConfigDataField;
        }
        set
        {
            this.remoteSiteConfigDataField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlArrayAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    [System.Xml.Serialization.XmlArrayItemAttribute("Item", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoItem[] SyncItems
    {
        get
        {
            return this.syncItemsField;
        }
        set
        {
            this.syncItemsField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlArrayAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    [System.Xml.Serialization.XmlArrayItemAttribute("ExtendedItem", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoItem[] ExtendedSyncItems
    {
        get
        {
            return this.extendedSyncItemsField;
        }
        set
        {
            this.extendedSyncItemsField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlArrayAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    [System.Xml.Serialization.XmlArrayItemAttribute("Scope", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoScopeItem[] ScopeItems
    {
        get
        {
            return this.scopeItemsField;
        }
        set
        {
            this.scopeItemsField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoFiles Files
    {
        get
        {
            return this.filesField;
        }
        set
        {
            this.filesField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public ScheduleInfoDirectories Directories
    {
        get
        {
            return this.directoriesField;
        }
        set
        {
            this.directoriesField = value;
        }
    }
}

/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
public partial class ScheduleInfoLocalSiteConfigData
{

    private string assetLibraryPathField;

    private string assetsPathField;

    private string privateAssetsPathField;

    private string sitePathField;

    private string uploadedFilesPathField;

    private string uploadedImagesPathField;

    private string workareaPathField;

    private string webSitePathField;

    private string localSiteAddressField;

    private string localAddressField;

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string AssetLibraryPath
    {
        get
        {
            return this.assetLibraryPathField;
        }
        set
        {
            this.assetLibraryPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string AssetsPath
    {
        get
        {
            return this.assetsPathField;
        }
        set
        {
            this.assetsPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string PrivateAssetsPath
    {
        get
        {
            return this.privateAssetsPathField;
        }
        set
        {
            this.privateAssetsPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string SitePath
    {
        get
        {
            return this.sitePathField;
        }
        set
        {
            this.sitePathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string UploadedFilesPath
    {
        get
        {
            return this.uploadedFilesPathField;
        }
        set
        {
            this.uploadedFilesPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string UploadedImagesPath
    {
        get
        {
            return this.uploadedImagesPathField;
        }
        set
        {
            this.uploadedImagesPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string WorkareaPath
    {
        get
        {
            return this.workareaPathField;
        }
        set
        {
            this.workareaPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string WebSitePath
    {
        get
        {
            return this.webSitePathField;
        }
        set
        {
            this.webSitePathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string LocalSiteAddress
    {
        get
        {
            return this.localSiteAddressField;
        }
        set
        {
            this.localSiteAddressField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string LocalAddress
    {
        get
        {
            return this.localAddressField;
        }
        set
        {
            this.localAddressField = value;
        }
    }
}

/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
public partial class ScheduleInfoRemoteSiteConfigData
{

    private string assetLibraryPathField;

    private string assetsPathField;

    private string privateAssetsPathField;

    private string sitePathField;

    private string uploadedFilesPathField;

    private string uploadedImagesPathField;

    private string workareaPathField;

    private string remoteAddressField;

    private string webSitePathField;

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string AssetLibraryPath
    {
        get
        {
            return this.assetLibraryPathField;
        }
        set
        {
            this.assetLibraryPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string AssetsPath
    {
        get
        {
            return this.assetsPathField;
        }
        set
        {
            this.assetsPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string PrivateAssetsPath
    {
        get
        {
            return this.privateAssetsPathField;
        }
        set
        {
            this.privateAssetsPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string SitePath
    {
        get
        {
            return this.sitePathField;
        }
        set
        {
            this.sitePathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string UploadedFilesPath
    {
        get
        {
            return this.uploadedFilesPathField;
        }
        set
        {
            this.uploadedFilesPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string UploadedImagesPath
    {
        get
        {
            return this.uploadedImagesPathField;
        }
        set
        {
            this.uploadedImagesPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string WorkareaPath
    {
        get
        {
            return this.workareaPathField;
        }
        set
        {
            this.workareaPathField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string RemoteAddress
    {
        get
        {
            return this.remoteAddressField;
        }
        set
        {
            this.remoteAddressField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlElementAttribute(Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
    public string WebSitePath
    {
        get
        {
            return this.webSitePathField;
        }
        set
        {
            this.webSitePathField = value;
        }
    }
}

/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
public partial class ScheduleInfoItem
{

    private string syncbinField;

    private string valueField;

    /// <remarks/>
    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string syncbin
    {
        get
        {
            return this.syncbinField;
        }
        set
        {
            this.syncbinField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTextAttribute()]
    public string Value
    {
        get
        {
            return this.valueField;
        }
        set
        {
            this.valueField = value;
        }
    }
}

/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
public partial class ScheduleInfoScopeItem
{

    private string valueField;

    /// <remarks/>
    [System.Xml.Serialization.XmlTextAttribute()]
    public string Value
    {
        get
        {
            return this.valueField;
        }
        set
        {
            this.valueField = value;
        }
    }
}

/// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
[System.SerializableAttribute()]
[System.Diagnostics.DebuggerStepThroughAttribute()]
[System.ComponentModel.DesignerCategoryAttribute("code")]
[System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
public partial class ScheduleInfoFiles
{

    private string filterField;

    private string valueField;

    /// <remarks/>
    [System.Xml.Serialization.XmlAttributeAttribute()]
    public string filter
    {
        get
        {
            return this.filterField;
        }
        set
        {
            this.filterField = value;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTextAttribute()]
    public string Value
    {
        get
        {
            return this.valueField;
        }
        set
        {
            this.valueField = value;
        }
    }
}
