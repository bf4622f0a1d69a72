/*
 * Holds a pass or fail flag and an optional message; IsValid defaults to false.
 */
namespace Jallavik.Cloud.Amazon
{
    public class ValidationResult
    {
        public bool IsValid
        {
            get;
            set;
        }

        public string Message
        {
            get;
            set;
        }
    }
} 
