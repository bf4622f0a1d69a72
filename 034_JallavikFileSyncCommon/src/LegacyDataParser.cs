namespace Jallavik.FileSync.Common
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Text;
	using System.Xml;
	using System.Xml.Serialization;

	/// <summary>
	/// Parses values retrieved from DB that's in legacy form
	/// </summary>
	public class LegacyDataParser
	{
		/// <summary>Gets the byte.</summary>
		/// <param name="number">The number.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static byte GetByte(object number, byte defaultValue)
		{
			byte legacyCeByteValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(number))
			{
				if (number != null)
				{
					// On a failed parse defaultValue is returned, e.g. "abc" gives defaultValue;
					// values above 255 fail the same way.
					if (!byte.TryParse(number.ToString(), out legacyCeByteValue))
						legacyCeByteValue = defaultValue;
				}
			}
			return legacyCeByteValue;
		}

		/// <summary>Gets the int32.</summary>
		/// <param name="number">The number.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static int GetInt32(object number, int defaultValue)
		{
			int legacyCeIntValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(number))
			{
				if (number != null)
				{
					// A failed parse returns defaultValue.
					if (!int.TryParse(number.ToString(), out legacyCeIntValue))
						legacyCeIntValue = defaultValue;
				}
			}
			return legacyCeIntValue;
		}

		/// <summary>
		/// converts legacy int64 values "number" in the database as string to long value, if convert operation fails, the "default" value is returned.
		/// </summary>
		/// <param name="number">number as raw database value</param>
		/// <param name="defaultValue">default value to return if conversion failes</param>
		/// <returns>original value</returns>
		public static long GetInt64(object number, int defaultValue)
		{
			// The default is an int, so a default outside the int range cannot be passed.
			long legacyCeLongValue = defaultValue;

			// If there is data, convert the value.
			if (IsNotDBNull(number))
			{
				if (number != null)
				{
					// A failed parse returns defaultValue.
					if (!long.TryParse(number.ToString(), out legacyCeLongValue))
						legacyCeLongValue = defaultValue;
				}
			}
			return legacyCeLongValue;
		}

		/// <summary>Gets the date time.</summary>
		/// <param name="dateTime">The date time.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static DateTime GetDateTime(object dateTime, DateTime defaultValue)
		{
			DateTime legacyCeDateTimeValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(dateTime))
			{
				if (dateTime != null)
				{
					// A failed parse yields defaultValue; parsing uses the current culture.
					if (!DateTime.TryParse(dateTime.ToString(), out legacyCeDateTimeValue))
						legacyCeDateTimeValue = defaultValue;
				}
			}
			return legacyCeDateTimeValue;
		}

		/// <summary>Gets the date time.</summary>
		/// <param name="dateTime">The date time.</param>
		/// <returns>Raw DB value</returns>
		public static object GetDateTime(DateTime dateTime)
		{
			// If there is data, convert the value.
			object sqlLegacyCeDatetime;
			// DateTime.MinValue is used as the "no value" marker and written as DBNull, mirroring
			// the read side.
			if (dateTime == DateTime.MinValue)
			{
				sqlLegacyCeDatetime = DBNull.Value;
			}
			else
			{
				sqlLegacyCeDatetime = dateTime;
			}

			return sqlLegacyCeDatetime;
		}

		/// <summary>Gets the string.</summary>
		/// <param name="stringValue">The string value.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static string GetString(object stringValue, string defaultValue)
		{
			string legacyCeStringValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(stringValue))
			{
				if (stringValue != null)
				{
					// An empty string is kept as is; only DBNull and null give defaultValue.
					legacyCeStringValue = stringValue.ToString();
				}
			}

			return legacyCeStringValue;
		}

		/// <summary>Gets the string.</summary>
		/// <param name="stringValue">The string value.</param>
		/// <returns>Raw DB value</returns>
		public static object GetString(string stringValue)
		{
			// If there is data, convert the value.
			object sqlLegacyCeString;
			// Only null becomes DBNull; an empty string is written as an empty string.
			if (stringValue == null)
			{
				sqlLegacyCeString = DBNull.Value;
			}
			else
			{
				sqlLegacyCeString = stringValue;
			}

			return sqlLegacyCeString;
		}

		/// <summary>Gets the unique identifier.</summary>
		/// <param name="guid">The unique identifier.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static Guid GetGuid(object guid)
		{
			Guid legacyCeGuidValue = new Guid();
			string guidString = GetString(guid, string.Empty);

			// Unparseable, empty or DBNull input returns Guid.Empty.
			Guid.TryParse(guidString, out legacyCeGuidValue);

			return legacyCeGuidValue;
		}

		/// <summary>Gets the bool.</summary>
		/// <param name="boolValue">The bool value.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static bool GetBool(object boolValue, bool defaultValue)
		{
			bool legacyCeBoolValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(boolValue))
			{
				if (boolValue != null)
				{
					// A failed parse returns defaultValue; numeric text such as
					// "1" does not parse as a boolean.
					if (!bool.TryParse(boolValue.ToString(), out legacyCeBoolValue))
						legacyCeBoolValue = defaultValue;
				}
			}
			return legacyCeBoolValue;
		}

		/// <summary>Gets the bool.</summary>
		/// <param name="boolValue">The bool value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static bool? GetBool(object boolValue)
		{
			// If there is data, convert the value.
			if (IsNotDBNull(boolValue))
			{
				if (boolValue != null)
				{
					bool result = false;
					// Unlike the overload with a default, any unparseable value gives null.
					if (bool.TryParse(boolValue.ToString(), out result))
					{
						return result;
					}
				}
			}
			return null;
		}

		/// <summary>Gets the profile status.</summary>
		/// <param name="status">The status.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static ProfileStatus GetProfileStatus(object status, ProfileStatus defaultValue)
		{
			ProfileStatus returnValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(status))
			{
				if (status != null)
				{
					int statusInteger = 0;
					if (int.TryParse(status.ToString(), out statusInteger))
					{
						// The cast does not check the value is a defined member, so an unknown
						// number passes through as is.
						returnValue = (ProfileStatus)statusInteger;
					}
				}
			}
			return returnValue;
		}

		/// <summary>Gets the type of the profile.</summary>
		/// <param name="type">The type.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static ProfileType GetProfileType(object type, ProfileType defaultValue)
		{
			ProfileType returnValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(type))
			{
				if (type != null)
				{
					int typeInteger = 0;
					if (int.TryParse(type.ToString(), out typeInteger))
					{
						returnValue = (ProfileType)typeInteger;
					}
				}
			}
			return returnValue;
		}

		/// <summary>Gets the trigger action.</summary>
		/// <param name="triggerAction">The trigger action.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static ScheduleInfo GetTriggerAction(object triggerAction)
		{
			ScheduleInfo scheduleInfo = null;
			if (IsNotDBNull(triggerAction))
			{
				// Only string values are deserialized; any other column type returns null.
				if (triggerAction != null && triggerAction.GetType() == typeof(string))
				{
					string triggerActionString = triggerAction.ToString();
					if (triggerActionString != null)
					{
						try
						{
							using (StringReader reader = new StringReader(triggerActionString))
							{
								XmlSerializer serializer = new XmlSerializer(typeof(ScheduleInfo));
								// A root element of another type throws InvalidOperationException,
								// which is logged and leaves null.
								scheduleInfo = serializer.Deserialize(reader) as ScheduleInfo;
							}
						}
						catch (InvalidOperationException exp)
						{
							ConsoleWriter.WriteLine("error", exp.ToString());
						}
					}
				}
			}
			return scheduleInfo;
		}

		/// <summary>Gets the trigger action.</summary>
		/// <param name="input">The input.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static string GetTriggerAction(ScheduleInfo input)
		{
			string result = null;
			if (input != null)
			{
				try
				{
					using (StringWriter writer = new StringWriter())
					{
						XmlWriterSettings settings = new XmlWriterSettings();
						// The output has no declaration, no indentation and no namespace
						// attributes, so it is a single compact element suited to storing in a
						// column.
						settings.OmitXmlDeclaration = true;
						settings.Indent = false;
						settings.NewLineOnAttributes = false;
						using (XmlWriter xmlWriter = XmlWriter.Create(writer, settings))
						{
							XmlSerializer serializer = new XmlSerializer(typeof(ScheduleInfo));
							XmlSerializerNamespaces xslNs = new XmlSerializerNamespaces();
							xslNs.Add(string.Empty, string.Empty); //This line is needed to remove the unnecesary namespaces and decl tags we typically see when serializing an object to xml.
							serializer.Serialize(xmlWriter, input, xslNs);
						}
						result = writer.GetStringBuilder().ToString();
					}
				}
				catch (InvalidOperationException exp)
				{
					ConsoleWriter.WriteLine("error", exp.ToString());
				}
			}
			return result;
		}

		/// <summary>Gets the schedule interval.</summary>
		/// <param name="interval">The interval.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static ScheduleInterval GetScheduleInterval(object interval, ScheduleInterval defaultValue)
		{
			ScheduleInterval returnValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(interval))
			{
				if (interval != null)
				{
					string intervalString = interval.ToString();
					if (!string.IsNullOrEmpty(intervalString.Trim()))
					{
						try
						{
							// Only the first character is used and it is cast to the enum by its
							// character code, e.g. "Daily" gives the member whose value is 'D'.
							// Leading whitespace is not trimmed before indexing.
							returnValue = (ScheduleInterval)intervalString[0];
						}
						catch (InvalidCastException exp)
						{
							ConsoleWriter.WriteLine("error", exp.ToString());
						}
					}
				}
			}
			return returnValue;
		}

		/// <summary>Gets the type of the sync conflict.</summary>
		/// <param name="input">The input.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <returns>The default value of the given type as well as the raw value</returns>
		public static SyncConflictType GetSyncConflictType(object input, SyncConflictType defaultValue)
		{
			SyncConflictType returnValue = defaultValue;
			// If there is data, convert the value.
			if (IsNotDBNull(input))
			{
				if (input != null)
				{
					int typeInteger = 0;
					if (int.TryParse(input.ToString(), out typeInteger))
					{
						// The cast does not check for a defined member.
						returnValue = (SyncConflictType)typeInteger;
					}
				}
			}
			return returnValue;
		}

		/// <summary>Converts the connection resolution policy.</summary>
		/// <param name="input">The input.</param>
		/// <returns>CMS version of conflict resolution policy</returns>
		public static CmsConflictResolutionPolicy ConvertConflictResolutionPolicy(string input)
		{
			CmsConflictResolutionPolicy policy = CmsConflictResolutionPolicy.None;
			if (!string.IsNullOrEmpty(input))
			{
				// Any non-empty text other than "source" or "destination" maps to
				// ApplicationDefined, while null or empty gives None.
				switch (input.ToLower())
				{
					case "source":
						policy = CmsConflictResolutionPolicy.SourceWins;
						break;
					case "destination":
						policy = CmsConflictResolutionPolicy.DestinationWins;
						break;
					default:
						policy = CmsConflictResolutionPolicy.ApplicationDefined;
						break;
				}
			}

			return policy;
		}

		/// <summary>Converts the connection resolution policy.</summary>
		/// <param name="input">The input.</param>
		/// <returns>Legacy version of conflict resolution policy</returns>
		public static string ConvertConflictResolutionPolicy(CmsConflictResolutionPolicy input)
		{
			string policy = string.Empty;
			// ApplicationDefined and None both become an empty string, so a round trip turns
			// ApplicationDefined into None.
			switch (input)
			{
				case CmsConflictResolutionPolicy.SourceWins:
					policy = "source";
					break;
				case CmsConflictResolutionPolicy.DestinationWins:
					policy = "destination";
					break;
			}

			return policy;
		}

		/// <summary>Converts the synchronize direction.</summary>
		/// <param name="input">The input.</param>
		/// <returns>gets currently set sync direction</returns>
		public static SyncClientSyncDirection ConvertSyncDirection(string input)
		{
			SyncClientSyncDirection syncDirection = SyncClientSyncDirection.None;
			if (!string.IsNullOrEmpty(input))
			{
				// Unknown text maps to None, the same as empty input.
				switch (input.ToLower())
				{
					case "bidirectional":
						syncDirection = SyncClientSyncDirection.Bidirectional;
						break;
					case "download":
						syncDirection = SyncClientSyncDirection.Download;
						break;
					case "upload":
						syncDirection = SyncClientSyncDirection.Upload;
						break;
				}
			}
			return syncDirection;
		}

		/// <summary>Converts the synchronize direction.</summary>
		/// <param name="input">The input.</param>
		public static string ConvertSyncDirection(SyncClientSyncDirection input)
		{
			string syncDirection = string.Empty;
			if (input != SyncClientSyncDirection.None)
			{
				switch (input)
				{
					case SyncClientSyncDirection.Bidirectional:
						syncDirection = "bidirectional";
						break;
					case SyncClientSyncDirection.Download:
						syncDirection = "download";
						break;
					case SyncClientSyncDirection.Upload:
						syncDirection = "upload";
						break;
				}
			}

			return syncDirection;
		}

		/// <summary>converts FilterType value ('include' and 'exclude') to a legacy string of ("include", "exclude")</summary>
		/// <param name="input">The type of the scope filter</param>
		/// <returns>"include" or "exclude"</returns>
		public static string ConvertFilterType(FilterType input)
		{
			string syncDirection = string.Empty;
			if (input != FilterType.None)
			{
				switch (input)
				{
					case FilterType.Include:
						syncDirection = "include";
						break;
					case FilterType.Exclude:
						syncDirection = "exclude";
						break;
				}
			}

			return syncDirection;
		}

		/// <summary>converts a legacy string ("include", "exclude") to a FilterType value</summary>
		/// <param name="input">The legacy string of the scope filter type</param>
		/// <returns>FilterType value</returns>
		public static FilterType ConvertFilterType(string input)
		{
			FilterType syncDirection = FilterType.None;
			if (!string.IsNullOrEmpty(input))
			{
				switch (input.ToLower())
				{
					case "include":
						syncDirection = FilterType.Include;
						break;
					case "exclude":
						syncDirection = FilterType.Exclude;
						break;
				}
			}

			return syncDirection;
		}

		/// <summary>Determines whether [is not database null] [the specified value].</summary>
		/// <param name="value">The value.</param>
		private static bool IsNotDBNull(object value)
		{
			// Only DBNull counts here; callers check null separately.
			return !(value is DBNull);
		}

		/// <summary>serializes list of strings as comma delimited string</summary>
		/// <param name="list">list of strings to be serialized</param>
		/// <returns>serialized string</returns>
		public static string serializeStringList(List<string> list)
		{
			StringBuilder builder = new StringBuilder();
			if (list != null)
			{
				foreach (string item in list)
				{
					// Items are not escaped, so an item containing a comma cannot be split back
					// apart; null items give empty entries.
					builder.Append(item + ",");
				}

				// Drops the trailing comma; an empty list gives an empty string.
				if (builder.Length > 0)
					builder.Remove(builder.Length - 1, 1);
			}

			return builder.ToString();
		}
	}
}
