/*
 * Turns library content and assets awaiting publication into search-index data. DoWork reads one
 * content item through get_publishwork_docs; when the action has ContentID -1 it hands the asset
 * id list to GetContentNeedPublishWork, which reads through get_publishassetwork_docs. Both paths
 * fill a SearchContentData with FillInRemainingFields, using a column offset of 0 or 3.
 * StoreDocumentForIndexing then builds the on-disk path under the public or private asset root and
 * derives a file size and a summary of up to 320 characters from the file or the HTML. It can
 * write the summary back, and it uses action id -1 to request a crawl instead of marking the
 * action.
 */
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using Jallavik.ASM.AssetConfig;
using Jallavik.ASM.AssetConfig.Utilities;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.FileSync.Framework.Subscriber.NetFxClient;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Unity.InterceptionExtension;
namespace Jallavik.Sync.SyncServices.Publish
{
	[Tag("Logger")]
	[Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection.ExceptionCallHandler("Log Policy")]
	public class PublishService : ActionService
	{
		/// <summary>
		/// This is static, so PDF summary and text extraction in GetTextFromFile runs one at a time
		/// across every instance in the process.
		/// </summary>
		static Object lockObj = new Object();

		/// <summary>
		/// PublishService translates library items that are to be published
		/// and loads them into the SearchDB for full text searching.
		/// </summary>
		public PublishService(Microsoft.Practices.Unity.IUnityContainer ewsContainer)
			: base(ewsContainer)
		{
		}
		public override void DoWork(ServiceSpecificConfigData confData, ContentActionKey actionKey)
		{
			IDataReader dataReader = null;
			SearchContentData searchContentData = null;
			try
			{
				/*
				* Check to see if we have either a single asset or a single content Id or a whole List of asset Ids from the Command line. 
				* If yes execute the below query else exectute the next one in the else block. 
				*/
				if (actionKey.ContentID == -1)
				{
					// ContentID -1 means AssetID carries a string of asset ids; that path reads,
					// stores and marks on its own, so DoWork returns straight after it.
					GetContentNeedPublishWork(confData, actionKey.AssetID, actionKey.ActionID);
					return;
				}
				else
				{
					Database db = new DatabaseProviderFactory().Create(confData.Database);
					System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("get_publishwork_docs");
					db.AddInParameter(dbCommand, "incontent_id", DbType.Int64, actionKey.ContentID);
					db.AddInParameter(dbCommand, "incontent_language", DbType.Int32, actionKey.ContentLanguage);
					//When we want to get a specific version of the asset pass in the AssetType
					db.AddInParameter(dbCommand, "incontent_type", DbType.Int32, actionKey.ContentType);
					dataReader = (IDataReader)db.ExecuteReader(dbCommand);
					if (dataReader.Read())
					{
						searchContentData = new SearchContentData();
						searchContentData.ID = actionKey.ContentID;
						searchContentData.Language = actionKey.ContentLanguage;
						searchContentData.Type = actionKey.ContentType;
						// Column 7 counts as a published file name only when it is non-null, not
						// the literal "NULL" and not empty; it is joined with the extension that
						// GetExtensionFromNameWithDot takes from column 8.
						if (!dataReader.IsDBNull(7) && dataReader.GetString(7) != "NULL" && dataReader.GetString(7) != "")
						{
							searchContentData.AssetPubFile = dataReader.GetString(7) + ConfigManager.GetExtensionFromNameWithDot(dataReader.GetString(8));
						}
						// With offset 0 the shared block starts at column 0: title in 0, HTML in
						// 1, summary in 2, and so on.
						FillInRemainingFields(ref searchContentData, dataReader, 0);
					}
					else
					{
						// A missing row is not treated as an error: the action is passed to
						// MarkAsSuccess and searchContentData stays null, so
						// StoreDocumentForIndexing below stores nothing.
						string eMessage = string.Format("Content Id: {0}, Content Language: {1} was not found in the database and hence will be purged from the perform_action table.", actionKey.ContentID.ToString(), actionKey.ContentLanguage.ToString());
						ConsoleWriter.WriteLine("warning", eMessage);
						//If the content id is not found we want to remove it from the action table so we don't hit it again.
						MarkAsSuccess(confData.Database, actionKey.ActionID);
					}
				}
			}
			catch (Exception exception)
			{
				// A read failure is recorded against the action and rethrown, so
				// StoreDocumentForIndexing is never reached for it.
				MarkAsFailure(confData.Database, actionKey.ActionID, exception.Message);
				throw;
			}
			finally
			{
				// The reader is closed in finally, so it is released before storing runs further
				// database commands.
				if (dataReader != null)
				{
					dataReader.Close();
					dataReader = null;
				}
			}
			try
			{
				StoreDocumentForIndexing(searchContentData, confData, actionKey.ActionID);
			}
			catch (Exception exception)
			{
				MarkAsFailure(confData.Database, actionKey.ActionID, exception.Message);
				throw;
			}
		}
		/// <summary>
		/// Query the database to get the next content needing work from the SearchIndex.
		/// </summary>
		public void GetContentNeedPublishWork(ServiceSpecificConfigData configData, String assetIds, int actionId)
		{
			SearchContentData contentData = null;
			IDataReader dataReader = null;
			try
			{
				Database db = new DatabaseProviderFactory().Create(configData.Database);
				System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("get_publishassetwork_docs");
				db.AddInParameter(dbCommand, "inassetids", DbType.String, assetIds);
				dataReader = (IDataReader)db.ExecuteReader(dbCommand);
				if (dataReader.Read())
				{
					contentData = new SearchContentData();
					// In the asset query the id is in column 0 and the language in column 1. The
					// shared block starts at column 3, so the published file name sits at 3 + 7 =
					// 10 and always gets a ".pdf" suffix.
					contentData.ID = dataReader.GetInt64(0);
					contentData.Language = dataReader.GetInt32(1);
					contentData.Type = (int)Jallavik.FileSync.Common.ContentType.Asset;
					if (!dataReader.IsDBNull(10))
					{
						contentData.AssetPubFile = dataReader.GetString(10) + ".pdf";
					}
					FillInRemainingFields(ref contentData, dataReader, 3);
				}
				else
				{
					string eMessage = string.Format("Asset Id(s): {0} was not found in the database and hence will be purged from the perform_action table.", assetIds);
					ConsoleWriter.WriteLine("warning", eMessage);
					//If the content id is not found we want to remove it from the action table so we don't hit it again.
					MarkAsSuccess(configData.Database, actionId);
				}
			}
			catch (Exception exception)
			{
				// If the Log Policy asks for a rethrow, the exception propagates. Otherwise the
				// failure is recorded with action id -1, and execution falls through to storing
				// with contentData possibly still null.
				if (ExceptionPolicy.HandleException(exception, "Log Policy"))
				{
					throw;
				}
				MarkAsFailure(configData.Database, -1, exception.Message);
			}
			finally
			{
				if (dataReader != null)
				{
					dataReader.Close();
					dataReader = null;
				}
			}
			//Storing the Document Meta Data and text content into the Index Folder
			try
			{
				// Action id -1 makes StoreDocumentForIndexing request a crawl and skip marking
				// success or failure.
				StoreDocumentForIndexing(contentData, configData, -1);
			}
			catch (Exception exception)
			{
				MarkAsFailure(configData.Database, -1, exception.Message);
				throw;
			}
		}
		/// <summary>
		/// FillInRemainingFields
		/// </summary>
		private void FillInRemainingFields(ref SearchContentData contentData, IDataReader dataReader, int startIndex)
		{
			// Every column is relative to startIndex: +0 title, +1 HTML, +2 summary, +4/+5 author
			// names, +6 folder, +9 quick link, +10 private flag, +11 meta count, +12 folder path,
			// +14 taxonomy, +15 to +17 go-live date, expiry action and expiry date, +18/+19
			// created and modified, +20 permission source, +21 searchable, +22 type. Up to +22
			// they are read with no FieldCount check.
			contentData.FolderID = dataReader.GetInt64(startIndex + 6); //FolderID
			// Both author fields get the two name columns joined by a space, e.g. "Ann" and "Lee"
			// give "Ann Lee".
			contentData.LastAuthor = dataReader.GetString(startIndex + 4) + " " + dataReader.GetString(startIndex + 5); //Last Auth
			contentData.Author = contentData.LastAuthor;
			contentData.Html = ReadBlob(dataReader, startIndex + 1);
			contentData.QuickLink = dataReader.GetString(startIndex + 9);
			if (!dataReader.IsDBNull(startIndex + 2))
			{
				// The stored summary is HTML-encoded here, which is why the later checks for an
				// empty summary decode it first.
				contentData.Summary = HttpUtility.HtmlEncode(ReadBlob(dataReader, startIndex + 2));
			}
			contentData.Comments = "";
			contentData.Title = dataReader.GetString(startIndex + 0);
			contentData.IsPrivate = dataReader.GetBoolean(startIndex + 10);
			contentData.MetaCount = dataReader.GetInt32(startIndex + 11);
			if (!dataReader.IsDBNull(startIndex + 12))
			{
				contentData.FolderPath = dataReader.GetString(startIndex + 12);
			}
			else
			{
				// A null folder path defaults to "/0", which later splits into the tokens "" and
				// "0".
				contentData.FolderPath = "/0";
			}
			if (!dataReader.IsDBNull(startIndex + 14))
			{
				contentData.TaxonomyCategory = dataReader.GetString(startIndex + 14);
			}
			else
			{
				contentData.TaxonomyCategory = "";
			}
			// A missing go-live date becomes DateTime.MinValue, a missing expiry action becomes 0,
			// and a missing expiry date becomes DateTime.MaxValue.
			if (!dataReader.IsDBNull(startIndex + 15))
				contentData.GoLiveDate = dataReader.GetDateTime(startIndex + 15);
			else
				contentData.GoLiveDate = DateTime.MinValue;
			if (!dataReader.IsDBNull(startIndex + 16))
				contentData.ExpiryAction = dataReader.GetInt32(startIndex + 16);
			else
				contentData.ExpiryAction = 0;
			if (!dataReader.IsDBNull(startIndex + 17))
				contentData.ExpiryDate = dataReader.GetDateTime(startIndex + 17);
			else
				contentData.ExpiryDate = DateTime.MaxValue;
			contentData.DateCreated = dataReader.GetDateTime(startIndex + 18);
			contentData.DateModified = dataReader.GetDateTime(startIndex + 19);
			contentData.InheritPermissionsFrom = dataReader.GetInt64(startIndex + 20);
			contentData.Searchable = dataReader.GetInt32(startIndex + 21);
			// Type is overwritten from the row, replacing what the caller set, e.g. the Asset
			// value assigned in GetContentNeedPublishWork.
			contentData.Type = dataReader.GetInt32(startIndex + 22);
			// XML Configurations
			if ((startIndex + 23 < dataReader.FieldCount) && (!dataReader.IsDBNull(startIndex + 23)))
			{
				// Columns from +23 onward are optional: each is read only when the result set has
				// that many columns, so a shorter procedure result still loads.
				contentData.XmlConfigID = dataReader.GetInt64(startIndex + 23);
			}
			if ((startIndex + 24 < dataReader.FieldCount) && (!dataReader.IsDBNull(startIndex + 24)))
			{
				contentData.XmlConfigName = dataReader.GetString(startIndex + 24);
			}
			// LibTag
			if ((startIndex + 25 < dataReader.FieldCount) && (!dataReader.IsDBNull(startIndex + 25)))
			{
				contentData.Tags = dataReader.GetString(startIndex + 25);
			}
			//Content SubType
			if ((startIndex + 26 < dataReader.FieldCount) && (!dataReader.IsDBNull(startIndex + 26)))
			{
				contentData.ContentSubType = dataReader.GetInt32(startIndex + 26);
			}
			// DisabledTaxonomyCategory is set to empty on a null value but left untouched when the
			// column is absent.
			if (startIndex + 27 < dataReader.FieldCount)
			{
				if (!dataReader.IsDBNull(startIndex + 27))
				{
					contentData.DisabledTaxonomyCategory = dataReader.GetString(startIndex + 27);
				}
				else
				{
					contentData.DisabledTaxonomyCategory = String.Empty;
				}
			}
		}
		/// <summary>
		/// Records the file size of the document and derives its summary text for indexing.
		/// </summary>
		private bool StoreDocumentMetaDataForIndexing(SearchContentData contentData, ServiceSpecificConfigData configData, String fileName)
		{
			// The type is forced to Pdf whatever the file's extension; GetTextFromFile takes its
			// PDF branch only for a ".pdf" extension.
			contentData.Type = (int)ContentType.Pdf;
			contentData.FileSize = FileSyncUtils.GetFileInfo(fileName);
			GetTextFromFile(fileName, contentData, configData);
			return true;
		}
		private void UpdateSummaryForContentBlock(SearchContentData contentData, ServiceSpecificConfigData configData)
		{
			int genAutoSummary = 0;
			// A missing or non-numeric GenerateAutoSummary leaves 0, so only the exact value 1
			// enables writing the summary back.
			System.Int32.TryParse(ConfigurationManager.AppSettings["GenerateAutoSummary"], out genAutoSummary);
			if ((genAutoSummary > 0) && (genAutoSummary == 1))
			{
				// Content whose subtype is Folder never has its summary written.
				if (contentData.ContentSubType != (int)Jallavik.FileSync.Common.ContentType.Folder)
				{
					//CMS 349886
					try
					{
						Database db = new DatabaseProviderFactory().Create(configData.Database);
						System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("update_autosummaryforcontent");
						db.AddInParameter(dbCommand, "inContentID", DbType.Int64, contentData.ID);
						db.AddInParameter(dbCommand, "inContentLanguage", DbType.Int32, contentData.Language);
						db.AddInParameter(dbCommand, "inSummary", DbType.String, contentData.Summary);
						db.ExecuteNonQuery(dbCommand);
					}
					catch
					{
						throw;
					}
				}
			}
		}
		private void RequestCrawl(SearchContentData contentData, ServiceSpecificConfigData configData)
		{
			// Two commands run in order: the first updates search for this content id and
			// language, the second sets the pending-crawl flag with no content parameters.
			Database db = new DatabaseProviderFactory().Create(configData.Database);
			using (System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("cms_updatecontentsearch"))
			{
				db.AddInParameter(dbCommand, "contentid", DbType.Int64, contentData.ID);
				db.AddInParameter(dbCommand, "languageid", DbType.Int32, contentData.Language);
				db.ExecuteNonQuery(dbCommand);
			}
			using (System.Data.Common.DbCommand dbCommand = db.GetStoredProcCommand("set_pending_crawl"))
			{
				db.AddInParameter(dbCommand, "is_pending", DbType.Boolean, 1);
				db.ExecuteNonQuery(dbCommand);
			}
		}
		private string GetTextFromFile(string fileName, SearchContentData contentData, ServiceSpecificConfigData configData)
		{
			string filePath = "";
			if (Path.GetExtension(fileName).ToLower() == ".pdf")
			{
				lock (lockObj)
				{
					bool isSummaryFromPdf = false;
					try
					{
						// The summary counts as missing when it is empty, or when HTML-decoding it
						// and replacing each tag with a space leaves an empty string; only then is
						// a PDF summary generated.
						if ((contentData.Summary == "") || Regex.Replace(HttpUtility.HtmlDecode(contentData.Summary), "<[^>]+?>", " ") == "")
						{
							isSummaryFromPdf = true;
							PdfToText pdfToText = new PdfToText();
							filePath = pdfToText.GetSummaryForFile(fileName);
							if (filePath != "")
							{
								// Summaries are capped at 320 characters of plain text before
								// encoding, e.g. 500 characters of text keep the first 320 and
								// become "<p>" + encoded text + "</p>".
								if (filePath.Length > 320)
								{
									contentData.Summary = "<p>" + HttpUtility.HtmlEncode(filePath.Substring(0, 320)) + "</p>";
								}
								else
								{
									contentData.Summary = "<p>" + HttpUtility.HtmlEncode(filePath.Substring(0, filePath.Length)) + "</p>";
								}
								UpdateSummaryForContentBlock(contentData, configData);
							}
						}
						// Full text extraction runs only when no summary was attempted here, which
						// means the item already had a summary.
						if ((filePath == "") && !isSummaryFromPdf)
						{
							PdfToText pdfToText = new PdfToText();
							pdfToText.ExtractText(fileName);
						}
						contentData.Type = (int)ContentType.Pdf;
					}
					catch
					{
						throw;
					}
				}
				return fileName + ".txt";
			}
			else if ((contentData.Summary == "") || Regex.Replace(HttpUtility.HtmlDecode(contentData.Summary), "<[^>]+?>", " ") == "")
			{
				// XML and SWF files get no summary from their file text.
				if ((Path.GetExtension(fileName).ToLower() != ".xml") && (Path.GetExtension(fileName).ToLower() != ".swf"))
				{
					FileToText fileToText = new FileToText();
					filePath = fileToText.GetSummaryForFile(fileName);
					// For .xls and .xlt files the joined default sheet names are stripped from the
					// extracted text; this comparison is case-sensitive, unlike the ".pdf" test
					// above.
					if ((Path.GetExtension(fileName) == ".xls") || (Path.GetExtension(fileName) == ".xlt"))
						filePath = filePath.Replace("Sheet3Sheet2Sheet1", "");
					if (filePath != "")
					{
						if (filePath.Length > 320)
						{
							contentData.Summary = "<p>" + HttpUtility.HtmlEncode(filePath.Substring(0, 320)) + "</p>";
						}
						else
						{
							contentData.Summary = "<p>" + HttpUtility.HtmlEncode(filePath.Substring(0, filePath.Length)) + "</p>";
						}
						UpdateSummaryForContentBlock(contentData, configData);
					}
				}
			}
			return "";
		}
		private string GetTextAndStoreContentType(string fileName, ContentType contentType, SearchContentData contentData, ServiceSpecificConfigData configData)
		{
			// Only the .txt name is derived and the type set; no file is read here.
			string filePath = fileName + ".txt";
			contentData.Type = (int)contentType;
			return filePath;
		}
		private bool StoreDocumentForIndexing(SearchContentData contentData, ServiceSpecificConfigData configData, int actionID)
		{
			try
			{
				// The site settings for configData.Database supply the asset roots that every path
				// below is built from.
				SiteDbSettings siteSettings = _siteDbCommonData.SiteDbConfigList.Find(configData.Database);
				if (actionID == -1 && contentData != null)
				{
					//When the command line contains the asset-id then there action id would be -1.
					RequestCrawl(contentData, configData);
				}
				if (contentData != null)
				{
					string[] delimiter = new string[] { "/" };
					// Each folder token is prefixed with "ekfol" and appended with a trailing
					// space, e.g. "/12/34" splits into "", "12" and "34", which adds "ekfol
					// ekfol12 ekfol34 ".
					string[] dirToks = contentData.FolderPath.Split(delimiter, System.StringSplitOptions.None);
					foreach (string dirEntry in dirToks)
					{
						contentData.SearchFolderPath += "ekfol" + dirEntry + " ";

					}

					string filelocation = "";
					// The asset root gets a trailing slash and backslashes, followed by the folder
					// path converted the same way and a separator, e.g. FolderPath "/12/34" ends
					// in "\12\34\".
					if (!contentData.IsPrivate)
						filelocation = Utilities.Text.EnsureTrailingSlash(siteSettings.AssetLocation).Replace("/", @"\") + contentData.FolderPath.Replace("/", @"\") + Path.DirectorySeparatorChar;
					else
						filelocation = Utilities.Text.EnsureTrailingSlash(siteSettings.PrivateAssetLocation).Replace("/", @"\") + contentData.FolderPath.Replace("/", @"\") + Path.DirectorySeparatorChar;

					if (!Directory.Exists(filelocation))
					{
						Directory.CreateDirectory(filelocation);
					}
					if (contentData.AssetPubFile != "")
					{
						string srcPath = filelocation + contentData.AssetPubFile;

						// A published file that does not exist is skipped without error, and the
						// action is still marked successful below.
						if (File.Exists(srcPath))
						{
							StoreDocumentMetaDataForIndexing(contentData, configData, srcPath);
						}
					}
					else
					{
						//if this is an image asset, locate the source image and derive a summary from it
						string srcFilePath = "";
						string libExt = Path.GetExtension(contentData.QuickLink);

						// Image assets without a published file locate the source image through
						// the quick link; AssetPubFile becomes id_language plus the extension,
						// e.g. 42, 1033 and ".jpg" give "42_1033.jpg".
						if ((contentData.Type == (int)Jallavik.FileSync.Common.ContentType.Asset) && IsImage(libExt))
						{
							contentData.AssetPubFile = contentData.ID.ToString() + "_" + contentData.Language + libExt;
							if (!contentData.IsPrivate)
							{
								string sfilelocation = filelocation + Path.DirectorySeparatorChar;
								if (!(Directory.Exists(sfilelocation)))
								{
									Directory.CreateDirectory(sfilelocation);
								}
								if (contentData.QuickLink.IndexOf("://") >= 0 && contentData.QuickLink.ToLower().IndexOf("uploadedimages") >= 0)
								{
									//CMS341320: Full URL with specific server name was not being extracted. Hence Image was missing.
									srcFilePath = Path.GetDirectoryName(siteSettings.AssetLocation.TrimEnd('\\')) + "\\" + contentData.QuickLink.Substring(contentData.QuickLink.ToLower().IndexOf("uploadedimages")).Replace("/", "\\");
								}
								else
								{
									srcFilePath = Path.GetDirectoryName(siteSettings.AssetLocation.TrimEnd('\\')) + contentData.QuickLink.Replace("/", "\\");
								}
							}
							else
							{
								string sfilelocation = filelocation + Path.DirectorySeparatorChar;
								if (!(Directory.Exists(sfilelocation)))
								{
									Directory.CreateDirectory(sfilelocation);
								}
								if (contentData.QuickLink.IndexOf("://") >= 0 && contentData.QuickLink.ToLower().IndexOf("uploadedimages") >= 0)
								{
									//CMS341320: Full URL with specific server name was not being extracted. Hence Image was missing.
									srcFilePath = Path.GetDirectoryName(siteSettings.PrivateAssetLocation.TrimEnd('\\')) + "\\" + contentData.QuickLink.Substring(contentData.QuickLink.ToLower().IndexOf("uploadedimages")).Replace("/", "\\");
								}
								else
								{
									srcFilePath = Path.GetDirectoryName(siteSettings.PrivateAssetLocation.TrimEnd('\\')) + contentData.QuickLink.Replace("/", "\\");
								}
							}
							// File size and summary come from the source image path, not from
							// filelocation.
							contentData.FileSize = FileSyncUtils.GetFileInfo(srcFilePath);
							GetTextFromFile(srcFilePath, contentData, configData);
						}
						else if (contentData.Type != (int)Jallavik.FileSync.Common.ContentType.Asset)
						{
							if ((contentData.Summary == "") || Regex.Replace(HttpUtility.HtmlDecode(contentData.Summary), "<[^>]+?>", " ") == "")
							{
								// Tags are replaced by spaces, e.g. "<b>Hi</b> there" gives " Hi
								// there", and the result is capped at 320 characters like the file
								// summaries.
								string tempSummary = Regex.Replace(contentData.Html, "<[^>]+?>", " ");
								if (tempSummary.Length > 320)
								{
									contentData.Summary = "<p>" + HttpUtility.HtmlEncode(tempSummary.Substring(0, 320)) + "</p>";
								}
								else
								{
									contentData.Summary = "<p>" + HttpUtility.HtmlEncode(tempSummary.Substring(0, tempSummary.Length)) + "</p>";
								}
								UpdateSummaryForContentBlock(contentData, configData);
							}
						}
					}
					// Runs with action id -1 are not marked; the caller handles their failure
					// path.
					if (actionID != -1)
					{
						MarkAsSuccess(configData.Database, actionID);
					}
				}
			}
			catch (Exception exception)
			{
				// The failure is recorded only for a real action id, and the exception is rethrown
				// either way.
				if (actionID != -1)
				{
					MarkAsFailure(configData.Database, actionID, exception.Message);
				}
				throw;
			}
			return true;
		}
		private bool IsImage(String libExt)
		{
			// The extension is lowercased first so ".JPG" matches; an empty extension matches no
			// case and returns false.
			String ext = libExt.ToLower();
			switch (ext)
			{
				case ".bmp":
				case ".ico":
				case ".cod":
				case ".cmx":
				case ".gif":
				case ".ief":
				case ".jpe":
				case ".jpeg":
				case ".jpg":
				case ".jfif":
				case ".pbm":
				case ".pgm":
				case ".png":
				case ".pnm":
				case ".ppm":
				case ".ras":
				case ".rgb":
				case ".svg":
				case ".tif":
				case ".tiff":
				case ".xbm":
				case ".xpm":
				case ".xwd":
					return true;
				default:
					return false;
			}
		}
	}
}
