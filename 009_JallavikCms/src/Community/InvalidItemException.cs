/*
 * Carries a collection of error strings alongside the exception message. The collection is written
 * under the key "errors" during serialization and read back by the serialization constructor, so
 * both must keep the same key. Message appends each error after the base message, and ToString
 * adds a fixed localized line after the base text.
 */
using System;
using System.Text;
using System.Collections.ObjectModel;
using Jallavik.Cms.Common;


namespace Jallavik.Cms.Community
{
    /// <summary>
    /// The exception that is thrown when a error occurs with an item.
    /// </summary>
    [Serializable]
    public class InvalidItemException : Exception
    {
        /// <summary>
        /// The shorter constructors supply an empty collection; the full constructor stores
        /// whatever collection it is given.
        /// </summary>
        private Collection<string> errorCollection;

        public InvalidItemException() : this(String.Empty, new Collection<string>(), null) {}
        public InvalidItemException(string message) : this(message, new Collection<string>(), null) {}
        public InvalidItemException(string message, Collection<string> errors) : this(message, errors, null) {}

        public InvalidItemException(string message, Collection<string> errors, Exception innerException) : base(message, innerException)
        {
            this.errorCollection = errors;
        }

        public InvalidItemException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) 
        {
            // Restores the collection that GetObjectData stored under "errors", cast back to
            // Collection<string>.
            this.errorCollection = (Collection<string>)info.GetValue("errors", typeof(Collection<string>));
        }
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // The errors are added before the base data so the exception round-trips through
            // serialization with its list intact.
            info.AddValue("errors", this.errorCollection);
            base.GetObjectData(info, context);
        }

        public Collection<string> Errors
        {
            get { return this.errorCollection; }
        }

        /// <summary>
        /// Gets a message that describes the current exception.
        /// </summary>
        public override string Message
        {
            get
            {    
                // Appends the base message, then each error followed by a line break. For base
                // text "Bad item" with errors "a" and "b", the result is "Bad itema", a line
                // break, "b" and a final line break.
                StringBuilder retVal = new StringBuilder(); 
                    retVal.Append(base.Message); 
                    
                    foreach (string error in errorCollection)
                {
                    retVal.AppendLine(error);
                }

                return retVal.ToString(); 
            }
        }

        /// <summary>
        /// Creates and returns a string representation of the current exception.
        /// </summary>
        public override string ToString()
        {
            // base.ToString includes the overridden Message, so the errors already appear once
            // before the fixed resource line is appended.
            StringBuilder retVal = new StringBuilder();

            // Add string from base first.
            retVal.Append(base.ToString());

            // Add custom message.
            retVal.AppendLine(Jallavik.Cms.Community.Errors.InvalidItemException_ErrorsOccurred);

            return retVal.ToString();
        }
    }
}
