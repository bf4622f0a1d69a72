namespace Jallavik.WindowsServices.Core.Search {
    using System.CodeDom.Compiler;
    using System.Web.Services;
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void Search1CompletedEventHandler(object sender, Search1CompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void Search2CompletedEventHandler(object sender, Search2CompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchCompletedEventHandler(object sender, SearchCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchTableCompletedEventHandler(object sender, SearchTableCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ExecuteSearchCompletedEventHandler(object sender, ExecuteSearchCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ExecuteSearch1CompletedEventHandler(object sender, ExecuteSearch1CompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchForCategoriesCompletedEventHandler(object sender, SearchForCategoriesCompletedEventArgs e);
}
