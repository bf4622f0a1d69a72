Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Extensibility

''' <summary>
''' Hands the content readers' events to the strategies registered for them (ObjectFactory's
''' strategy lists). A Before event may be cancelled by a strategy: CheckCancelAction then throws
''' before the action runs.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' Each handler below calls this once per event, so the strategy list is looked up again on
    ''' every call, keyed by the object name such as "Content", "Blog" or "Collection".
    ''' </summary>
    Private Function GetStrategies(Of T As Class)(ByVal objectName As String) As List(Of T)
        Return ObjectFactory.GetStrategyList(Of T)(objectName)
    End Function

    ''' <summary>
    ''' A new args object is made for every strategy call, so whatever one strategy sets on its args
    ''' is not seen by the next strategy or by CheckCancelAction for another strategy.
    ''' </summary>
    Private Function StrategyArgs(ByVal id As Long) As CmsEventArgs
        Return New CmsEventArgs(id, m_RequestInfo)
    End Function

    ''' <summary>
    ''' Strategies run in list order, and each one's cancel check runs before the next strategy is
    ''' called, so an exception from the check stops the loop and the later strategies never see the
    ''' event.
    ''' </summary>
    Protected Sub OnBeforePublishContent(ByVal data As ContentData)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            Dim args As CmsEventArgs = StrategyArgs(data.Id)
            strategy.OnBeforePublishContent(data, args)
            ' GetCurrentMethod().Name yields the enclosing method's own name, here
            ' "OnBeforePublishContent", so renaming this method changes the action name the check
            ' receives.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    ''' <summary>
    ''' After handlers make no cancel check, so anything a strategy sets on these args is discarded
    ''' once its call returns.
    ''' </summary>
    Protected Sub OnAfterPublishContent(ByVal data As ContentData)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            strategy.OnAfterPublishContent(data, StrategyArgs(data.Id))
        Next
    End Sub

    ''' <summary>
    ''' The Before pattern here takes only the id, so strategies must decide on cancelling without
    ''' the content data.
    ''' </summary>
    Protected Sub OnBeforeDeleteContent(ByVal id As Long)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            Dim args As CmsEventArgs = StrategyArgs(id)
            strategy.OnBeforeDeleteContent(id, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterDeleteContent(ByVal id As Long)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            strategy.OnAfterDeleteContent(id, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>
    ''' Blog posts go to the strategies listed under "Blog", not to the "Content" list used by
    ''' OnBeforePublishContent.
    ''' </summary>
    Protected Sub OnBeforePublishBlogPost(ByVal data As ContentData)
        For Each strategy As Jallavik.Cms.Extensibility.Content.BlogStrategy In GetStrategies(Of Jallavik.Cms.Extensibility.Content.BlogStrategy)("Blog")
            Dim args As CmsEventArgs = StrategyArgs(data.Id)
            strategy.OnBeforePublishBlogPost(data, args)
            ' The name passed is "OnBeforePublishBlogPost", so the cancel check can tell this
            ' action apart from the content publish check.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterPublishBlogPost(ByVal data As ContentData)
        For Each strategy As Jallavik.Cms.Extensibility.Content.BlogStrategy In GetStrategies(Of Jallavik.Cms.Extensibility.Content.BlogStrategy)("Blog")
            strategy.OnAfterPublishBlogPost(data, StrategyArgs(data.Id))
        Next
    End Sub

    ''' <summary>
    ''' The collection's own Id is used for the args, so the strategies receive the same id as the
    ''' data they are given.
    ''' </summary>
    Protected Sub OnAfterUpdateCollection(ByVal data As Organization.ContentCollectionData)
        For Each strategy As CollectionStrategy In GetStrategies(Of CollectionStrategy)("Collection")
            strategy.OnAfterUpdateCollection(data, StrategyArgs(data.Id))
        Next
    End Sub

    Protected Sub OnAfterDeleteCollection(ByVal id As Long)
        For Each strategy As CollectionStrategy In GetStrategies(Of CollectionStrategy)("Collection")
            strategy.OnAfterDeleteCollection(id, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>
    ''' The strategy method has a different name from this wrapper (OnAfterMetaTypeDeleted), so a
    ''' search by the wrapper's name will not find the strategy side.
    ''' </summary>
    Protected Sub OnAfterDeleteMetaDataType(ByVal id As Long)
        For Each strategy As MetaDataStrategy In GetStrategies(Of MetaDataStrategy)("MetaData")
            strategy.OnAfterMetaTypeDeleted(id, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>The configuration as the strategies see it: the id and what the package collection holds.</summary>
    Private Shared Function ToXmlConfigData(ByVal id As Long, ByVal values As Collection) As XmlConfigData
        ' Each property is set only when its key is present, so a missing key leaves that property
        ' at its default. For example, a collection holding only "CollectionTitle" gives data with
        ' just Id and Title set, and a null collection gives Id alone.
        Dim data As New XmlConfigData()
        data.Id = id
        If values IsNot Nothing Then
            If EkFunctions.DoesKeyExist(values, "CollectionTitle") Then data.Title = CStr(values("CollectionTitle"))
            If EkFunctions.DoesKeyExist(values, "CollectionDescription") Then data.Description = CStr(values("CollectionDescription"))
            If EkFunctions.DoesKeyExist(values, "EditXslt") Then data.EditXslt = CStr(values("EditXslt"))
            If EkFunctions.DoesKeyExist(values, "SaveXslt") Then data.SaveXslt = CStr(values("SaveXslt"))
            If EkFunctions.DoesKeyExist(values, "XmlSchema") Then data.XmlSchema = CStr(values("XmlSchema"))
            If EkFunctions.DoesKeyExist(values, "XmlNameSpace") Then data.XmlNameSpace = CStr(values("XmlNameSpace"))
        End If
        Return data
    End Function

    Protected Sub OnAfterPublishXmlConfiguration(ByVal id As Long, ByVal values As Collection)
        ' The data is converted once before the loop and the same value is handed to every
        ' strategy, while the args are still made fresh for each one.
        Dim data As XmlConfigData = ToXmlConfigData(id, values)
        For Each strategy As XmlConfigurationStrategy In GetStrategies(Of XmlConfigurationStrategy)("XmlConfiguration")
            strategy.OnAfterPublishXmlConfiguration(data, StrategyArgs(id))
        Next
    End Sub

    Protected Sub OnAfterUpdateXmlConfiguration(ByVal id As Long, ByVal values As Collection)
        Dim data As XmlConfigData = ToXmlConfigData(id, values)
        For Each strategy As XmlConfigurationStrategy In GetStrategies(Of XmlConfigurationStrategy)("XmlConfiguration")
            strategy.OnAfterUpdateXmlConfiguration(data, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>
    ''' Deletion passes only the id, because the configuration values are not available here.
    ''' </summary>
    Protected Sub OnAfterDeleteXmlConfiguration(ByVal id As Long)
        For Each strategy As XmlConfigurationStrategy In GetStrategies(Of XmlConfigurationStrategy)("XmlConfiguration")
            strategy.OnAfterDeleteXmlConfiguration(id, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>
    ''' Template deletion is the only template event with a cancel check; OnAfterDeleteTemplate
    ''' below only notifies.
    ''' </summary>
    Protected Sub OnBeforeDeleteTemplate(ByVal id As Long)
        For Each strategy As TemplateStrategy In GetStrategies(Of TemplateStrategy)("Template")
            Dim args As CmsEventArgs = StrategyArgs(id)
            strategy.OnBeforeDeleteTemplate(id, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterDeleteTemplate(ByVal id As Long)
        For Each strategy As TemplateStrategy In GetStrategies(Of TemplateStrategy)("Template")
            strategy.OnAfterDeleteTemplate(id, StrategyArgs(id))
        Next
    End Sub

    Protected Sub OnAfterUpdateTaskCategory(ByVal data As TaskCategoryData)
        For Each strategy As TaskCategoryStrategy In GetStrategies(Of TaskCategoryStrategy)("TaskCategory")
            ' TaskCategoryData exposes its id as ID, not Id as on the other data types.
            strategy.OnAfterUpdateTaskCategory(data, StrategyArgs(data.ID))
        Next
    End Sub

    Protected Sub OnAfterDeleteTaskCategory(ByVal id As Long)
        For Each strategy As TaskCategoryStrategy In GetStrategies(Of TaskCategoryStrategy)("TaskCategory")
            strategy.OnAfterDeleteTaskCategory(id, StrategyArgs(id))
        Next
    End Sub

    ''' <summary>
    ''' Runs before content is updated, with the same per-strategy args and cancel check as the
    ''' publish and delete Before handlers.
    ''' </summary>
    Protected Sub OnBeforeUpdateContent(ByVal data As ContentData)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            Dim args As CmsEventArgs = StrategyArgs(data.Id)
            strategy.OnBeforeUpdateContent(data, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    ''' <summary>
    ''' Unlike the other handlers this one is Public, so code outside the class can raise the
    ''' after-update notification directly.
    ''' </summary>
    Public Sub OnAfterUpdateContent(ByVal data As ContentData)
        For Each strategy As ContentStrategy In GetStrategies(Of ContentStrategy)("Content")
            strategy.OnAfterUpdateContent(data, StrategyArgs(data.Id))
        Next
    End Sub

    Protected Sub OnBeforeUpdateBlogPost(ByVal data As ContentData)
        For Each strategy As Jallavik.Cms.Extensibility.Content.BlogStrategy In GetStrategies(Of Jallavik.Cms.Extensibility.Content.BlogStrategy)("Blog")
            Dim args As CmsEventArgs = StrategyArgs(data.Id)
            strategy.OnBeforeUpdateBlogPost(data, args)
            ' The cancel check receives "OnBeforeUpdateBlogPost", separate from the
            ' "OnBeforeUpdateContent" name used for ordinary content.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterUpdateBlogPost(ByVal data As ContentData)
        For Each strategy As Jallavik.Cms.Extensibility.Content.BlogStrategy In GetStrategies(Of Jallavik.Cms.Extensibility.Content.BlogStrategy)("Blog")
            strategy.OnAfterUpdateBlogPost(data, StrategyArgs(data.Id))
        Next
    End Sub

End Class
