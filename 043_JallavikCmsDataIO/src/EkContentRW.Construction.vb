Imports Jallavik.Cms.Common

Partial Public Class EkContentRW

    ''' <summary>Set while a batch (several items at once) is processed: SetContentState then leaves the asset states to the batch.</summary>
    Public Property MultiProcessed As Boolean = False

    ''' <summary>
    ''' Takes the request and the SQL dialect of its provider: on SQL Server scalar functions are
    ''' called through "dbo.", null values are replaced with isnull and reads take the nolock hint;
    ''' on Oracle NVL replaces nulls and neither prefix nor hint is used.
    ''' </summary>
    Public Sub New(ByVal RequestInfo As EkRequestInformation)
        MyBase.New(RequestInfo)
        m_RequestInfo = RequestInfo
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        If m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.Oracle Then
            m_strFunctionPrefix = ""
            m_strNullFunction = "NVL"
            m_strTableHint = ""
        Else
            m_strFunctionPrefix = "dbo."
            m_strNullFunction = "isnull"
            m_strTableHint = " with(nolock) "
        End If
    End Sub

End Class
