namespace Jallavik.Cloud.Azure.Validator
{
    /// <summary>One check before an Azure deployment.</summary>
    public interface IValidator
    {
        ValidationResult Validate();
    }
}
