/*
 * Holds the option set for the jQuery UI dialog call. Each property is serialized under its
 * JsonProperty name and has a DefaultValue attribute beside it. DialogBase passes Height, Width,
 * Stack and Zindex straight through its own properties. At PreRender it overwrites AutoOpen,
 * Draggable, Resizable, Modal and Zindex, and it sets Title, Buttons and Position when those are
 * given. Buttons and Position carry JavaScript text built by DialogBase rather than plain values.
 * A size of 0 is the unset state, and DialogBase checks for it in RenderControl.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.ComponentModel;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Newtonsoft.Json;

    public class DialogOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Each value set here equals the DefaultValue attribute on its property, such as AutoOpen
        /// true, Modal false and every size 0.
        /// </summary>
        public DialogOptions()
        {
            this.CloseOnEscape = true;
            this.AutoOpen = true;
            this.Draggable = true;
            this.Height = 0;
            this.MaxHeight = 0;
            this.MaxWidth = 0;
            this.MinHeight = 0;
            this.MinWidth = 0;
            this.Modal = false;
            this.Resizable = true;
            this.Stack = true;
            this.Width = 0;
            this.Zindex = 0;
        }

        [DefaultValue(false)]
        [JsonProperty(PropertyName = "disabled")]
        public bool Disabled { get; set; }

        [DefaultValue(true)]
        [JsonProperty(PropertyName = "autoOpen")]
        public bool AutoOpen { get; set; }

        /// <summary>
        /// Holds the object literal text that DialogBase builds from its visible buttons.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "buttons")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Buttons { get; set; }

        [DefaultValue(true)]
        [JsonProperty(PropertyName = "closeOnEscape")]
        public bool CloseOnEscape { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "closeText")]
        public string CloseText { get; set; }

        [DefaultValue(false)]
        [JsonProperty(PropertyName = "dialogClass")]
        public bool DialogClass { get; set; }

        [DefaultValue(true)]
        [JsonProperty(PropertyName = "draggable")]
        public bool Draggable { get; set; }

        /// <summary>
        /// DialogBase adds an auto-height script when this is 0 and resizing is off.
        /// </summary>
        [DefaultValue(0)]
        [JsonProperty(PropertyName = "height")]
        public int Height { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "hide")]
        public string Hide { get; set; }

        [DefaultValue(0)]
        [JsonProperty(PropertyName = "maxHeight")]
        public int MaxHeight { get; set; }

        [DefaultValue(0)]
        [JsonProperty(PropertyName = "maxWidth")]
        public int MaxWidth { get; set; }

        [DefaultValue(0)]
        [JsonProperty(PropertyName = "minHeight")]
        public int MinHeight { get; set; }

        [DefaultValue(0)]
        [JsonProperty(PropertyName = "minWidth")]
        public int MinWidth { get; set; }

        [DefaultValue(false)]
        [JsonProperty(PropertyName = "modal")]
        public bool Modal { get; set; }

        /// <summary>
        /// DialogBase writes array text here, for example ['center','center'] for the input center.
        /// </summary>
        [DefaultValue("")]
        [JsonProperty(PropertyName = "position")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Position { get; set; }

        [DefaultValue(true)]
        [JsonProperty(PropertyName = "resizable")]
        public bool Resizable { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "show")]
        public string Show { get; set; }

        [DefaultValue(true)]
        [JsonProperty(PropertyName = "stack")]
        public bool Stack { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "title")]
        public string Title { get; set; }

        [DefaultValue(0)]
        [JsonProperty(PropertyName = "width")]
        public int Width { get; set; }

        /// <summary>
        /// DialogBase sets this to 999999 for every visible dialog, and its create handler applies
        /// the value to the dialog wrapper.
        /// </summary>
        [DefaultValue(0)]
        [JsonProperty(PropertyName = "zIndex")]
        public int Zindex { get; set; }


    }
}
