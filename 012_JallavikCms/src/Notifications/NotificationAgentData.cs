using System;
using Microsoft.Practices.EnterpriseLibrary.Validation; // REF: Microsoft.Practices.EnterpriseLibrary.Validation.dll

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// A Data Entity that contains all the provider information used to send notification messages.
    /// </summary>    
    [Serializable]
    public class NotificationAgentData : CmsData<NotificationAgentData>
    {
        #region Fields

        private long _id;
        private string _name;
        private string _typeName;
        private bool _isEnabled;
        /// <summary>
        /// Description defaults to an empty string, unlike Name and TypeName, which default to
        /// null.
        /// </summary>
        private string _description = string.Empty;
        #endregion


        #region Constructors
        /// <summary>
        /// Leaves Name and TypeName null, so Validate fails until both are set.
        /// </summary>
        public NotificationAgentData()
        {
        }

        /// <summary>
        /// Constructor for <see cref="NotificationAgentData"/>
        /// </summary>
        /// <param name="id">Id of the custom object.</param>
        /// <param name="name">Name of the custom object.</param>
        /// <param name="description">Description of the custom object.</param>
        /// <param name="typeName">Type name of the custom object.</param>
        /// <param name="isEnabled">True - When custom object is enabled or false - When it is disabled.</param>
        public NotificationAgentData(long id, string name, string description, string typeName, bool isEnabled)
        {
            this._id = id;
            this._name = name;
            // A null description passed here replaces the empty-string default.
            this._description = description;
            this._typeName = typeName;
            this._isEnabled = isEnabled;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the id of the notification agent using a long integer.
        /// </summary>
        public override long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Gets or sets the name of the notification agent using a string.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Gets or sets the description on the notification agent using a string.
        /// </summary>
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        /// <summary>
        /// Gets or sets the notification agent class name using a string.
        /// </summary>
        public string TypeName
        {
            // Name of the agent type. Validate requires it to be non-empty.
            get { return _typeName; }
            set { _typeName = value; }
        }

        /// <summary>
        /// Gets or sets whether or not this notification agent is enabled using a boolean.
        /// </summary>
        public bool IsEnabled
        {
            // Enabled state is stored as given and is not checked by Validate.
            get { return _isEnabled; }
            set { _isEnabled = value; }
        }


        #endregion Properties


        #region Methods

        /// <summary>
        /// Validates the state of the data instance.
        /// </summary>
        /// <returns>Returns a list of messages describing the state of the instance.</returns>
        public ValidationResults Validate()
        {
            // Both checks always run, so an instance missing both Name and TypeName gets two
            // results rather than stopping at the first.
            ValidationResults results = new ValidationResults();

            //Check Name
            if (string.IsNullOrEmpty(this.Name))
            {
                // The key argument names the failing property, so callers can map each message to
                // its field.
                results.AddResult(new ValidationResult("The Name property is required.", this, "Name", "", null));
            }

            //Check Type
            if (string.IsNullOrEmpty(this.TypeName))
            {
                results.AddResult(new ValidationResult("The TypeName property is required.", this, "TypeName", "", null));
            }

            return results;
        }
        #endregion
    }

}
