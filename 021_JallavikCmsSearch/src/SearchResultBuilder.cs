/*
 * Holds one search result row as a dictionary keyed by standardized property names and lets
 * callers test and write its values. One of the three Initialize overloads must run first, since
 * every other member reads the row field. Each lookup and write passes the name through
 * PropertyNamestandardized.GetCorrectPropertyName, so a raw name and a typed PropertyExpression
 * reach the same key. Typed reads are left to derived classes through the abstract GetValue
 * overloads, which work on the same protected row.
 */
namespace Jallavik.Cms.Search{using System;using System.Collections.Generic;using System.Data;using System.Globalization;using System.Threading;using Jallavik.Cms.Search.Expressions;public abstract class SearchResultBuilder:ISearchResultBuilder{protected IDictionary<string,object>row;public IDictionary<string,object>Initialize(){this.row=new Dictionary<string,object>();return this.row;}
/// <summary>
/// Keeps a reference to the caller's dictionary rather than copying it, so later SetValue calls
/// change that dictionary too. Its existing keys are used as given, not standardized.
/// </summary>
public IDictionary<string,object>Initialize(IDictionary<string,object>row){this.row=row;return this.row;}
/// <summary>
/// Copies every column value under its standardized name, and DBNull cells stay DBNull, which
/// IsNull treats as null. If two column names standardize to the same key, the later column's value
/// wins.
/// </summary>
public IDictionary<string,object>Initialize(DataRow row){ this.row = new Dictionary<string, object>(); foreach(DataColumn dc in row.Table.Columns){string key=PropertyNamestandardized.GetCorrectPropertyName(dc.ColumnName);this.row[key]=row[dc];}return this.row;}
public bool IsNull(PropertyExpression property){return IsNull(PropertyNamestandardized.GetCorrectPropertyName(property.Name));}
/// <summary>
/// The dictionary indexer throws KeyNotFoundException for an absent key, so check HasProperty first
/// when a property may be missing.
/// </summary>
public bool IsNull(string propertyName){propertyName=PropertyNamestandardized.GetCorrectPropertyName(propertyName);return(row[propertyName]is DBNull||row[propertyName]==null);}
public bool HasProperty(PropertyExpression property){return HasProperty(PropertyNamestandardized.GetCorrectPropertyName(property.Name));}
public bool HasProperty(string propertyName){return row.ContainsKey(PropertyNamestandardized.GetCorrectPropertyName(propertyName));}
public bool IsMultiValue(PropertyExpression property){return IsMultiValue(PropertyNamestandardized.GetCorrectPropertyName(property.Name));}
/// <summary>
/// A plain string value counts as single-valued, since string implements IEnumerable&lt;char&gt;,
/// not IEnumerable&lt;string&gt;. Sequences of other element types, such as int, are also reported
/// as single values.
/// </summary>
public bool IsMultiValue(string propertyName){propertyName=PropertyNamestandardized.GetCorrectPropertyName(propertyName);return(row[propertyName]is IEnumerable<string>||row[propertyName]is IEnumerable<double>||row[propertyName]is IEnumerable<long>||row[propertyName]is IEnumerable<DateTime>||row[propertyName]is IEnumerable<bool>);}
/// <summary>
/// Adds the key or overwrites an existing value; the typed overloads below do the same with the
/// value type fixed by the expression.
/// </summary>
public virtual void SetValue(string propertyName,object value){row[PropertyNamestandardized.GetCorrectPropertyName(propertyName)]=value;}
public virtual void SetValue(BooleanPropertyExpression property,bool value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(DatePropertyExpression property,DateTime value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(IntegerPropertyExpression property,long value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(DecimalPropertyExpression property,double value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(StringPropertyExpression property,string value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(StringMultiValuePropertyExpression property,IEnumerable<string>value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(IntegerMultiValuePropertyExpression property,IEnumerable<long>value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(DecimalMultiValuePropertyExpression property,IEnumerable<double>value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(BooleanMultiValuePropertyExpression property,IEnumerable<bool>value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
public virtual void SetValue(DateMultiValuePropertyExpression property,IEnumerable<DateTime>value){row[PropertyNamestandardized.GetCorrectPropertyName(property.Name)]=value;}
/// <summary>
/// Throws NullReferenceException if no Initialize overload has run yet.
/// </summary>
public int PropertyCount{get{return this.row.Count;}}
public abstract object GetValue(string property);
public abstract bool GetValue(BooleanPropertyExpression property);
public abstract IEnumerable<bool>GetValue(BooleanMultiValuePropertyExpression property);
public abstract long GetValue(IntegerPropertyExpression property);
public abstract IEnumerable<long>GetValue(IntegerMultiValuePropertyExpression property);
public abstract double GetValue(DecimalPropertyExpression property);
public abstract IEnumerable<double>GetValue(DecimalMultiValuePropertyExpression property);
public abstract DateTime GetValue(DatePropertyExpression property);
public abstract IEnumerable<DateTime>GetValue(DateMultiValuePropertyExpression property);
public abstract string GetValue(StringPropertyExpression property);
public abstract IEnumerable<string>GetValue(StringMultiValuePropertyExpression property);
}}
