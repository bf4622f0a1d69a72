Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Extensibility
Imports Jallavik.Cms.Managers
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.SharedEnums
Imports System.Web
Imports Tellara = Jallavik.Cms.Common.EkConstants

Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider
#Region "Blog GetBlogEntries"

    ''' <summary>
    ''' Returns a xml string for blog entries list
    ''' </summary>
    ''' <param name="BlogID"></param>
    ''' <param name="DateToStart"></param>
    ''' <param name="MaxNumber"></param>
    ''' <param name="LanguageID"></param>
    ''' <returns>Returns xml string</returns>
    Public Function GetBlogEntries(ByVal BlogID As Long, ByVal DateToStart As Date, ByVal MaxNumber As Integer, ByVal LanguageID As Integer, ByVal _ShowTitle As Boolean) As String
        ' Passes an empty string and a new Hashtable for each call, so no custom parameters
        ' are shared between calls, and nothing the callee puts in the table comes back to
        ' this caller.
        Return GetBlogEntries(BlogID, DateToStart, MaxNumber, LanguageID, _ShowTitle, "", New Hashtable())
    End Function
    ''' <summary>
    ''' returns xml string with blog entry description, related comments count
    ''' </summary>
    ''' <param name="_Blog"></param>
    ''' <param name="DateToStart"></param>
    ''' <param name="MaxNumber"></param>
    ''' <param name="_ShowTitle"></param>
    ''' <param name="DisplayPost"></param>
    ''' <param name="customparams"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBlogEntries(ByVal _Blog As BlogData, ByVal DateToStart As Date, ByVal MaxNumber As Integer, _
                                ByVal _ShowTitle As Boolean, ByVal DisplayPost As Long, ByVal scUniqueID As String, _
                                ByRef customparams As Hashtable) As String
        ' Fills the last argument of the full overload with 0 and hands customparams on as
        ' received, so this caller and the full version work on the same table.
        Return GetBlogEntries(_Blog, DateToStart, MaxNumber, _ShowTitle, DisplayPost, scUniqueID, customparams, 0)
    End Function

#End Region


End Class
