Imports Jallavik.Cms.DataIO

''' <summary>
''' EkUser members that 004's UserAPI calls: user lists by name, the directory attribute mapping and
''' the user custom properties, each read from or written to the user data layer.
''' </summary>
Partial Public NotInheritable Class EkUser

    ''' <summary>The users (and groups, by userNameTypes) of the comma-separated names.</summary>
    Public Function GetUsersByUserName(ByVal userNames As String, Optional ByVal userNameTypes As String = "") As Collection
        Return New EkUserRW(m_RequestInfo).GetUsersByUserName(userNames, userNameTypes)
    End Function

    Public Function GetADMapping(ByVal callerId As Long, ByVal mapType As String, ByVal map As Integer, ByVal exclude As Integer, ByVal editable As Integer) As AdMappingData()
        Return New EkUserRW(m_RequestInfo).GetADMappingArray(mapType, map, exclude, editable)
    End Function

    ''' <summary>
    ''' Sets the directory attribute of each editable mapping whose CMS name is a key of pagedata
    ''' (a Collection of directory attribute names keyed by CMS name).
    ''' </summary>
    Public Sub UpdateADMapping(ByVal userId As Long, ByVal pagedata As Object)
        Dim values As Collection = CType(pagedata, Collection)
        Dim dataLayer As New EkUserRW(m_RequestInfo)
        For Each mapping As AdMappingData In dataLayer.GetADMappingArray("", 1, -1, 1)
            If mapping IsNot Nothing AndAlso values.Contains(mapping.CmsName) Then
                dataLayer.UpdateADMapping(mapping.CmsName, CStr(values(mapping.CmsName)))
            End If
        Next
    End Sub

    Public Function GetAllUserByCustomProperty(ByVal propType As EkEnumeration.ObjectPropertyValueTypes, ByVal propValues As String) As UserData()
        Return New EkUserRW(m_RequestInfo).GetAllUserByCustomProperty(propType, propValues)
    End Function

    Public Function GetAllCustomProperty(ByVal orderBy As String) As UserCustomPropertyData()
        Return New EkUserRW(m_RequestInfo).GetAllCustomProperty(orderBy)
    End Function

    Public Function GetCustomProperty(ByVal id As Long) As UserCustomPropertyData
        Return New EkUserRW(m_RequestInfo).GetCustomProperty(id)
    End Function

    ''' <summary>The user's stored values, a Collection per property keyed by the property id.</summary>
    Public Function GetCustomPropertyData(ByVal userId As Long) As Collection
        Return New EkUserRW(m_RequestInfo).GetCustomPropertyData(userId)
    End Function

End Class
