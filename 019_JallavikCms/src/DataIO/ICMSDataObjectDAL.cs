namespace Jallavik.Cms.DataIO
{
	using System.Collections.Generic;
	using System.Data;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Interfaces.Context;

	/// <summary>
	/// This interface for DAL objects is used to provide the necessary methods
	/// utilized by the CMSDataObjectManager. The configuration of where to get the information to fulfill
	/// these methods can be provided by either extending off of CMSDataObjectManagerBase or providing additional
	/// overrideable methods that will allow for SQL parameters to be supplied within a more dynamic method (such as reading from an xml configuration file.)				
	/// </summary>
	/// <remarks>This object has been built with the intentions of being highly efficient and easy to use.
	/// "Easy to use" is meant to allow for developers to configure their methods to access their database with minimal code.
	/// And by maintaining CMSDataObjectManager with control over how the hit on the database is made, we are
	/// expecting to provide a "convention over configuration" approach to built out managers.
	/// </remarks>
	/// <typeparam name="T">The type of CmsDataObject to be used by this DAL Implementation.</typeparam>
	/// <typeparam name="U">A type used for the column map.  This generic type is determined by the object being converted from the DB.</typeparam>
	public interface ICMSDataObjectDAL<T, U>
		where T : ICmsDataObject
	{
		/// <summary>
		/// Builds the CMSDataObject from the IDataReader. This can be configured with specific logic or presented to allow
		/// CMSDataObjectManagerBase to perform it's specific mechanism of moving the database contents into an object.
		/// This is used for both List and Get method calls.
		/// </summary>
		/// <param name="reader">Reader with database content to be assigned to the object</param>
		/// <returns>A new item of type T</returns>
		T GetFromReader(IDataReader reader);

		/// <summary>
		/// Returns a list of GenericDALParameters.  This set of parameters can be used to determine what the object has
		/// or hasn't for a more dynamic configuration.
		/// </summary>
		/// <param name="item">Object to attempt to retrieve parameters from</param>
		List<GenericDALParameter> Parameters(T item);

		/// <summary>
		/// The procedure used to Add the object.
		/// </summary>
		string PROCCreate { get; }

		/// <summary>
		/// Procedure used to update the object.  This is .Update()
		/// </summary>
		string PROCUpdate { get; }

		/// <summary>
		/// Procedure utilized to Remove the object.  This is .Remove()
		/// </summary>
		string PROCDelete { get; }

		/// <summary>
		/// Tells the manager whether GetCommandText is a stored procedure name or raw text, as with
		/// ADO.NET's CommandType.
		/// </summary>
		CommandType GetCommandType { get; }
		/// <summary>
		/// Command used for reads; it must agree with GetCommandType, or the command runs as the
		/// wrong kind.
		/// </summary>
		string GetCommandText { get; }

		/// <summary>
		/// Determines whether or not the .Add() will utilize the ADO methods available to the DAL object or
		/// if the method will be overriden and used as specified in the DAL object.
		/// </summary>
		bool AddOverride { get; }

		/// <summary>
		/// Determines whether or not the .Update() will utilize the ADO methods available to the DAL object or
		/// if the method will be overriden and used as specified in the DAL object.
		/// </summary>
		bool UpdateOverride { get; }

		/// <summary>
		/// Determines whether or not the .Delete() will utilize the ADO methods available to the DAL object or 
		/// if the method will be overriden and used as specified in the DAL object.
		/// </summary>
		bool DeleteOverride { get; }

		/// <summary>
		/// Determines whether or not the .Get() should utilize a specified GetList() that relies on paging versus
		/// what's set forth in the object.
		/// </summary>
		bool GetOverride { get; }

		/// <summary>
		/// Provides the ability to determine whether or not GetList() will call the internalGetList() method
		/// versus the GetOverride() method.
		/// </summary>
		bool GetListOverride { get; }

		/// <summary>
		/// Provides a Dictionary object for mapping to the columns for the object.
		/// </summary>
		Dictionary<U, string> GetColumnMap();
	}
}
