' Adds a shorter GetBlogString overload to the CommonApi partial class, which fills in two extra
' arguments and leaves all the work to the fuller overload.
Imports System.DateTime
Imports Jallavik.Cms.BusinessObjectsResources
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.Contracts
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.GroupAPI
Imports Jallavik.Cms.Social
Imports Jallavik.Cms.SiteAPI
Imports Jallavik.Cms.UserAPI
Imports Jallavik.Cms.WorkareaAPI

Partial Public Class CommonApi
	Inherits CommonApiBase
	Implements IRequestInfoProvider

#Region "Blog"

	''' <summary>
	''' Returns whatever the fuller overload returns, and passes CustomParams on ByRef, so a
	''' reassignment made there reaches this caller.
	''' </summary>
	Public Function GetBlogString(ByVal BlogID As Long, ByVal scUniqueID As String, ByVal MaxNumber As Integer, ByVal ShowDate As Date, ByVal ShowRSS As Boolean, ByVal ShowMode As String, ByVal ArchiveMode As EkEnumeration.BlogArchiveMode, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As Hashtable, ByVal header As System.Web.UI.HtmlControls.HtmlHead) As String
		' Passes the literal 0 after CustomParams and BlogStartDateRange.All last, so callers of
		' this overload cannot narrow the start date range.
		Return GetBlogString(BlogID, scUniqueID, MaxNumber, ShowDate, ShowRSS, ShowMode, ArchiveMode, urlpath, urlparams, CustomParams, 0, header, EkEnumeration.BlogStartDateRange.All)
	End Function

#End Region

End Class 'end CommonApi class
