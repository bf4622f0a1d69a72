Imports Jallavik.Cms.DataIO

''' <summary>
''' User custom property definitions, as the business objects' CustomProperty manager writes them:
''' each write goes to the user data layer between its before and after strategy events.
''' </summary>
Partial Public NotInheritable Class EkUser

    ''' <summary>Adds the property definition and gives back the id it was stored under.</summary>
    Public Function AddCustomProperty(ByVal propertyData As UserCustomPropertyData) As Long
        OnBeforeAddUserCustomProperty(propertyData)
        propertyData.Id = New EkUserRW(m_RequestInfo).AddCustomProperty(propertyData)
        OnAfterAddUserCustomProperty(propertyData)
        Return propertyData.Id
    End Function

    Public Sub UpdateCustomProperty(ByVal propertyData As UserCustomPropertyData)
        OnBeforeUpdateUserCustomProperty(propertyData)
        Call New EkUserRW(m_RequestInfo).UpdateCustomProperty(propertyData)
        OnAfterUpdateUserCustomProperty(propertyData)
    End Sub

    ''' <summary>Deletes the definition: with labelOnly, only its row in the request's language.</summary>
    Public Sub DeleteCustomProperty(ByVal id As Long, ByVal labelOnly As Boolean)
        OnBeforeDeleteUserCustomProperty(id)
        Call New EkUserRW(m_RequestInfo).DeleteCustomProperty(id, labelOnly)
        OnAfterDeleteUserCustomProperty(id)
    End Sub

End Class
