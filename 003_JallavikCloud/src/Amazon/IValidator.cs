/*
 * Declares the contract for checks that return a ValidationResult from Validate.
 */
namespace Jallavik.Cloud.Amazon
{
    public interface IValidator
    {
        ValidationResult Validate(); 
    }
}
