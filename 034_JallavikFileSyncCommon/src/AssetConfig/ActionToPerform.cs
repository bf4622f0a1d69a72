namespace Jallavik.ASM.AssetConfig
{
    /// <summary>What the asset server does with a queued content item.</summary>
    public enum ActionToPerform
    {
        None = 0,
        Publish,
        Delete,
        Category,
        Forum,
        PDF
    }
}
