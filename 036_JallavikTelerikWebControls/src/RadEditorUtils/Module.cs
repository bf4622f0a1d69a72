/*
 * Describes one editor module and converts it to and from XML and script. FromXml reads a module
 * element's attributes and its parameter children. The XML WriteTo writes only the attributes that
 * differ from the defaults. The script WriteTo emits one array literal, with the parameters as its
 * last item.
 */
using System;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class Module
	{
		private string _name = string.Empty;
		private string _dockingZoneId = string.Empty;
		/// <summary>
		/// Enabled, visible and dockable all default to true, so the XML writer records them only
		/// when they are false.
		/// </summary>
		private bool _isEnabled = true;
		private bool _isVisible = true;
		private bool _isDockable = true;
		private string _controlPage = string.Empty;
		private string _scriptFile = string.Empty;
		private ParameterCollection _parameters = new ParameterCollection();

		/// <summary>
		/// The URL to the JS file that will contain all the methods that are required by the Module button handler.
		/// </summary>
		public string ScriptFile
		{
			get { return _scriptFile; }
			set { _scriptFile = value; }
		}
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		public ParameterCollection Parameters
		{
			get { return _parameters; }
		}
		public bool IsDockable
		{
			get { return _isDockable; }
			set { _isDockable = value; }
		}
		public string DockingZoneId
		{
			get { return _dockingZoneId; }
			set { _dockingZoneId = value; }
		}
		public bool IsEnabled
		{
			get { return _isEnabled; }
			set { _isEnabled = value; }
		}
		public bool IsVisible
		{
			get { return _isVisible; }
			set { _isVisible = value; }
		}
		public string ControlPage
		{
			get { return _controlPage; }
			set { _controlPage = value; }
		}
		
		public Module()
		{
			;
		}
		public Module(string name, string controlPage)
		{
			_name = name;
			_controlPage = controlPage;
		}
		public Module(string name) : this(name, string.Empty)
		{
			;
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("module");
			writer.WriteAttributeString("name", Name);

			if (string.Empty != DockingZoneId)
			{
				writer.WriteAttributeString("dockingZone", DockingZoneId);
			}
			
			// bool.ToString writes "False", which FromXml reads back because bool.Parse ignores
			// case.
			if (!IsDockable)
			{
				writer.WriteAttributeString("dockable", IsDockable.ToString());
			}
			if (!IsVisible)
			{
				writer.WriteAttributeString("visible", IsVisible.ToString());
			}
			if (!IsEnabled)
			{
				writer.WriteAttributeString("enabled", IsEnabled.ToString());
			}
			if (string.Empty != ControlPage)
			{
				writer.WriteAttributeString("controlPage", ControlPage);
			}
			if (string.Empty != ScriptFile)
			{
				writer.WriteAttributeString("scriptFile", ScriptFile);
			}

            for (int i = 0; i < Parameters.Count; i++)
			{
				Parameters[i].WriteTo(writer);
			}
			writer.WriteEndElement();
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			// Produces ['name','zone',dockable,visible,'controlPage','scriptFile',params], with
			// the flags written as unquoted true or false and no slot for IsEnabled. For example,
			// Module("Find") with default settings starts ['Find','',true,true, before the two
			// paths and the parameters.
			writer.Write("['{0}','{1}',{2},{3},'{4}','{5}',", Name, DockingZoneId, IsDockable? "true" : "false", IsVisible? "true" : "false", Utility.FixPath(ControlPage), Utility.FixPath(ScriptFile));
			Parameters.WriteTo(writer);
			writer.Write("]");
		}

		internal static Module FromXml(XmlNode node)
		{
			Module module = new Module();
			// Attribute names are matched regardless of case. Unknown attributes are ignored, and
			// absent ones keep their defaults.
			for(int i=0;i < node.Attributes.Count;i++)
			{
				XmlAttribute attribute = node.Attributes[i];
				switch (attribute.Name.ToLower())
				{
						case "name":
							module.Name = attribute.Value;
							break;
						case "dockingzone":
							module.DockingZoneId = attribute.Value;
							break;
						// A value that bool.Parse rejects, such as "yes", falls back to true for
						// enabled and visible, but to false for dockable.
						case "enabled":
							try
							{
								module.IsEnabled = bool.Parse(attribute.Value);
							}
							catch(Exception)
							{
								module.IsEnabled = true;
							}
							break;
						case "visible":
							try
							{
								module.IsVisible = bool.Parse(attribute.Value);
							}
							catch(Exception)
							{
								module.IsVisible = true;
							}
							break;
						case "dockable":
							try
							{
								module.IsDockable = bool.Parse(attribute.Value);
							}
							catch(Exception)
							{
								module.IsDockable = false;
							}
							break;
						case "controlpage":
							module.ControlPage = attribute.Value;
							break;
						case "scriptfile":
							module.ScriptFile = attribute.Value;
							break;
				}
			}
			// Only direct child elements named parameter are read, in document order.
			XmlNodeList parameterNodes = node.SelectNodes("parameter");
			for(int i=0;i<parameterNodes.Count;i++)
			{
				module.Parameters.Add(Parameter.FromXml(parameterNodes[i]));
			}
			return module;
		}
	}
}
