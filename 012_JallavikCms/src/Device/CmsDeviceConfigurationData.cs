/*
 * Holds one device configuration record: a name, display size, a list of models, and nullable
 * order, display and device-type values. Validate delegates to the base, so any rules come from
 * there and from the attributes on these properties.
 */
using Jallavik.Cms.Settings;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Device
{
    [Serializable, DataContract]
    public class CmsDeviceConfigurationData : CmsData<CmsDeviceConfigurationData>
    {
        #region Constructors
        public CmsDeviceConfigurationData() : base() { }
        /// <summary>
        /// The argument order differs from the property order: order comes second and id third, so
        /// positional callers must follow this list. The models list is stored by reference, so
        /// later changes to the caller's list show through Models.
        /// </summary>
        public CmsDeviceConfigurationData(
            string name,
            Nullable<int> order,
            long id,
            Nullable<int> width,
            Nullable<int> height,
            List<string> models,
            Nullable<int> displayfor,
            Nullable<int> devicetype
        )
        {
            this.Id = id;
            this.Name = name;
            
            this.Width = width;
            this.Height = height;
            this.Models = models;

            this.Order = order;
            this.DisplayFor = displayfor;
            this.DeviceType = devicetype;
        }
        #endregion

        #region Helper Properties
        /// <summary>
        /// A minimum length of 1 rejects an empty name, as the message says a title is
        /// required. A null name is still checked by the validator.
        /// </summary>
        [StringLengthValidator(1, 100, MessageTemplate = "Title is required and has a max length of 100.")]
        public string Name { get; set; }
        /// <summary>
        /// Width, Height, Order, DisplayFor and DeviceType are nullable, so null means unset and is
        /// distinct from zero.
        /// </summary>
        public Nullable<int> Width { get; set; }
        public Nullable<int> Height { get; set; }
        public List<string> Models { get; set; }
        public Nullable<int> Order { get; set; }
        public Nullable<int> DisplayFor { get; set; }
        public Nullable<int> DeviceType { get; set; }
        #endregion

        #region Operations
        /// <summary>
        /// Adds no rules of its own; it returns whatever the base Validate yields for this
        /// instance.
        /// </summary>
        public override ValidationResults Validate()
        {
            return base.Validate();
        }
        #endregion
    }
}
