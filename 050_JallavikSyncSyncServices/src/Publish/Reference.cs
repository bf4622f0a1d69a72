#pragma warning disable 1591

namespace Jallavik.Sync.SyncServices.Publish {
    using System;
    
    /// <remarks/>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("89BCB740-6119-101A-BCB7-00DD010655AF")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFilter {
        
        /// <remarks/>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int Init([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U4)] Jallavik.Sync.SyncServices.Publish.IFILTER_INIT grfFlags, uint cAttributes, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPArray, SizeParamIndex=1)] Jallavik.Sync.SyncServices.Publish.FULLPROPSPEC[] aAttributes, ref uint pdwFlags);
        
        /// <remarks/>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int GetChunk(out Jallavik.Sync.SyncServices.Publish.STAT_CHUNK pStat);
        
        /// <remarks/>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        int GetText(ref uint pcwcBuffer, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.LPWStr)] System.Text.StringBuilder buffer);
        
        /// <remarks/>
        void GetValue(ref System.UIntPtr ppPropValue);
        
        /// <remarks/>
        void BindRegion([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] Jallavik.Sync.SyncServices.Publish.FILTERREGION origPos, ref System.Guid riid, ref System.UIntPtr ppunk);
    }
    
    /// <remarks/>
    public enum ContentType {
        
        /// <remarks/>
        Html = 1,
        
        /// <remarks/>
        Forms = 2,
        
        /// <remarks/>
        Documents = 101,
        
        /// <remarks/>
        Images = 106,
        
        /// <remarks/>
        MultiMedia = 104,
        
        /// <remarks/>
        Forum = 1111,
        
        /// <remarks/>
        Blog = 1112,
        
        /// <remarks/>
        Pdf = Documents,
    }
    
    /// <remarks/>
    [System.FlagsAttribute()]
    public enum CHUNKSTATE {
        
        /// <remarks/>
        CHUNK_TEXT = 1,
        
        /// <remarks/>
        CHUNK_VALUE = 2,
        
        /// <remarks/>
        CHUNK_FILTER_OWNED_VALUE = 4,
    }
    
    /// <remarks/>
    public partial struct PROPSPEC {
        
        /// <remarks/>
        public uint ulKind;
        
        /// <remarks/>
        public Jallavik.Sync.SyncServices.Publish.PROPSPEC_UNION union;
    }
    
    /// <remarks/>
    [System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Explicit)]
    public partial struct PROPSPEC_UNION {
        
        /// <remarks/>
        [System.Runtime.InteropServices.FieldOffsetAttribute(0)]
        public uint propid;
        
        /// <remarks/>
        [System.Runtime.InteropServices.FieldOffsetAttribute(0)]
        public System.IntPtr lpwstr;
    }
    
    /// <remarks/>
    public enum CHUNK_BREAKTYPE {
        
        /// <remarks/>
        CHUNK_NO_BREAK = 0,
        
        /// <remarks/>
        CHUNK_EOW = 1,
        
        /// <remarks/>
        CHUNK_EOS = 2,
        
        /// <remarks/>
        CHUNK_EOP = 3,
        
        /// <remarks/>
        CHUNK_EOC = 4,
    }
    
    /// <remarks/>
    [System.FlagsAttribute()]
    public enum IFILTER_INIT : uint {
        
        /// <remarks/>
        NONE = 0,
        
        /// <remarks/>
        CANON_PARAGRAPHS = 1,
        
        /// <remarks/>
        HARD_LINE_BREAKS = 2,
        
        /// <remarks/>
        CANON_HYPHENS = 4,
        
        /// <remarks/>
        CANON_SPACES = 8,
        
        /// <remarks/>
        APPLY_INDEX_ATTRIBUTES = 16,
        
        /// <remarks/>
        APPLY_CRAWL_ATTRIBUTES = 256,
        
        /// <remarks/>
        APPLY_OTHER_ATTRIBUTES = 32,
        
        /// <remarks/>
        INDEXING_ONLY = 64,
        
        /// <remarks/>
        SEARCH_LINKS = 128,
        
        /// <remarks/>
        FILTER_OWNED_VALUE_OK = 512,
    }
    
    /// <remarks/>
    public partial struct FULLPROPSPEC {
        
        /// <remarks/>
        public System.Guid guidPropSet;
        
        /// <remarks/>
        public Jallavik.Sync.SyncServices.Publish.PROPSPEC psProperty;
    }
    
    /// <remarks/>
    public partial struct STAT_CHUNK {
        
        /// <remarks/>
        public uint idChunk;
        
        /// <remarks/>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U4)]
        public Jallavik.Sync.SyncServices.Publish.CHUNK_BREAKTYPE breakType;
        
        /// <remarks/>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.U4)]
        public Jallavik.Sync.SyncServices.Publish.CHUNKSTATE flags;
        
        /// <remarks/>
        public uint locale;
        
        /// <remarks/>
        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
        public Jallavik.Sync.SyncServices.Publish.FULLPROPSPEC attribute;
        
        /// <remarks/>
        public uint idChunkSource;
        
        /// <remarks/>
        public uint cwcStartSource;
        
        /// <remarks/>
        public uint cwcLenSource;
    }
    
    /// <remarks/>
    public partial struct FILTERREGION {
        
        /// <remarks/>
        public uint idChunk;
        
        /// <remarks/>
        public uint cwcStart;
        
        /// <remarks/>
        public uint cwcExtent;
    }
}
#pragma warning restore 1591
