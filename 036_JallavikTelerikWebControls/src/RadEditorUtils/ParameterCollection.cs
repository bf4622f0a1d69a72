using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Ordered list of Parameter (a module's or a dialog's name and value pairs).
	/// </summary>
	[Serializable]
	public class ParameterCollection : CollectionBase
	{
		public Parameter this[int index]
		{
			get { return (Parameter)List[index]; }
		}

		public virtual void Add(Parameter parameter)
		{
			List.Add(parameter);
		}

		protected override void OnValidate(object value)
		{
			base.OnValidate(value);
			if (!(value is Parameter))
			{
				throw new ArgumentException("Collection only supports Parameter objects.");
			}
		}

		/// <summary>
		/// Writes the pairs as an array of arrays, e.g. [['size','10'],['mode','a']]; none gives [].
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int i = 0; i < Count; i++)
			{
				if (i > 0) writer.Write(",");
				this[i].WriteTo(writer);
			}
			writer.Write("]");
		}
	}

	/// <summary>
	/// The editor's modules, in the order of the tools file.
	/// </summary>
	[Serializable]
	public class ModuleCollection : CollectionBase
	{
		public Module this[int index]
		{
			get { return (Module)List[index]; }
		}

		public virtual void Add(Module module)
		{
			List.Add(module);
		}

		protected override void OnValidate(object value)
		{
			base.OnValidate(value);
			if (!(value is Module))
			{
				throw new ArgumentException("Collection only supports Module objects.");
			}
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("modules");
			for (int i = 0; i < Count; i++)
			{
				this[i].WriteTo(writer);
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Disabled modules are left out of the script, as Module's script form has no enabled flag.
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			bool wroteOne = false;
			writer.Write("[");
			for (int i = 0; i < Count; i++)
			{
				if (!this[i].IsEnabled) continue;
				if (wroteOne) writer.Write(",");
				this[i].WriteTo(writer);
				wroteOne = true;
			}
			writer.Write("]");
		}
	}

	/// <summary>
	/// The parameters of each dialog, by dialog name (case-insensitive), in the order first set.
	/// </summary>
	[Serializable]
	public class DialogParameterCollection : NameObjectCollectionBase
	{
		public ParameterCollection this[string dialogName]
		{
			get { return (ParameterCollection)BaseGet(dialogName); }
			set { BaseSet(dialogName, value); }
		}

		public void Clear()
		{
			BaseClear();
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("dialogParameters");
			for (int i = 0; i < Count; i++)
			{
				writer.WriteStartElement("dialog");
				writer.WriteAttributeString("name", BaseGetKey(i));
				ParameterCollection parameters = (ParameterCollection)BaseGet(i);
				for (int p = 0; p < parameters.Count; p++)
				{
					parameters[p].WriteTo(writer);
				}
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Each dialog is written as its name and its parameters: [['DocumentManager',[['a','b']]]].
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int i = 0; i < Count; i++)
			{
				if (i > 0) writer.Write(",");
				writer.Write("['{0}',", BaseGetKey(i));
				((ParameterCollection)BaseGet(i)).WriteTo(writer);
				writer.Write("]");
			}
			writer.Write("]");
		}
	}

	/// <summary>
	/// The parameters a dialog control works with, by name; values may be of any type (a string
	/// array for a browser's FileFilters, for example).
	/// </summary>
	public class InternalDialogParameters : DictionaryBase
	{
		public object this[string name]
		{
			get { return InnerHashtable[name]; }
			set { InnerHashtable[name] = value; }
		}
	}
}
