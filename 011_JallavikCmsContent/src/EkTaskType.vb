' Holds one task type's fields and uses them to add and update task types and task categories
' through DataIO.EkContentRW. Categories and task types both go through the same private add path;
' a category is a task type with an empty description and a parent ID of zero. Update and delete
' write one EkTaskHistory entry for each item the data layer returns. Lookups build a new
' EkContentRW from the stored request info and return its Collection unchanged. GetTaskTypeJS
' turns a category collection into client script that fills and applies a taskboard task-type
' filter. GetTaskTypeByActivity creates the form-submission category and its two task types when
' none exist yet.
#Region "Imports"

Imports Jallavik
Imports Jallavik.Cms.Common.EkConstants
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json

#End Region

''' <summary>
''' Each add or update overwrites the instance fields before passing Me to the data layer, so an
''' instance holds the values of its most recent call, not a record loaded from storage.
''' </summary>
Public Class EkTaskType

#Region "Properties"
    Private m_lngTaskTypeID As Long
    Private m_strTaskTypeTitle As String
    Private m_strTaskTypeDescription As String
    Private m_lngParentTaskTypeID As Long
    Private m_bActive As Boolean
    ''' <summary>
    ''' Activity is the stored enum value, and Active is a boolean. pAddTaskType sets Active to True
    ''' for any activity other than None, and UpdateTaskType keeps the two in step.
    ''' </summary>
    Private m_enActivity As Common.EkEnumeration.TaskTypeActivity

    ''' <summary>
    ''' Set once in the constructor and reused for every EkContentRW and EkTaskHistory this class
    ''' creates, so an instance cannot do any data work without it.
    ''' </summary>
    Private m_RequestInfo As Common.EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private m_strSite As String = ""

    ''' <summary>
    ''' Marks an unset ID or parent after Initialize, which keeps it apart from 0, the parent ID
    ''' given to categories. It is also passed to every history entry written by update and delete.
    ''' </summary>
    Private Const m_clngInitial_Numeric As Long = -1
    Private Const m_cstrDefaultCategoryDescription As String = ""
    Private Const m_clngDefaultCategoryParentID As Long = 0
    Private Const m_cenDefaultCategoryActivity As Common.EkEnumeration.TaskTypeActivity = Common.EkEnumeration.TaskTypeActivity.Active
    ''' <summary>
    ''' Text given to every history entry that UpdateTaskType and DeleteTaskType write.
    ''' </summary>
    Private Const m_cstrUnassignedTaskType As String = "[Not Specified]"

    ''' <summary>
    ''' The key under which UpdateTaskType reads the stored parent ID from the collection that
    ''' GetTaskTypeByID returns.
    ''' </summary>
    Private Const m_cstrTblTaskType_ColParentID As String = "admin_only_change"
    Private Const m_cstrTblTaskType_ColTaskTypeTitle As String = "task_type_title"
    Private Const m_cstrTblTaskType_ColTaskTypeID As String = "task_type_id"
    Private Const m_cstrTblTaskType_ColTaskTypeDesc As String = "task_type_description"
    ''' <summary>
    ''' Holds the activity value. UpdateTaskType reads it with CInt, GetTaskTypeJS tests a task
    ''' type's value with CBool (so any nonzero value counts as active), and it writes a category's
    ''' raw value into the script.
    ''' </summary>
    Private Const m_cstrTblTaskType_ColActive As String = "active"

    Public Property Active() As Boolean
        Get
            Return m_bActive
        End Get
        Set(ByVal Value As Boolean)
            m_bActive = Value
        End Set
    End Property

    Public Property Activity() As Common.EkEnumeration.TaskTypeActivity
        Get
            Return m_enActivity
        End Get
        Set(ByVal Value As Common.EkEnumeration.TaskTypeActivity)
            m_enActivity = Value
        End Set
    End Property

    Public Property ParentTaskTypeID() As Long
        Get
            Return m_lngParentTaskTypeID
        End Get
        Set(ByVal Value As Long)
            m_lngParentTaskTypeID = Value
        End Set
    End Property

    Public Property TaskTypeDescription() As String
        Get
            Return m_strTaskTypeDescription
        End Get
        Set(ByVal Value As String)
            m_strTaskTypeDescription = Value
        End Set
    End Property

    Public Property TaskTypeTitle() As String
        Get
            Return m_strTaskTypeTitle
        End Get
        Set(ByVal Value As String)
            m_strTaskTypeTitle = Value
        End Set
    End Property

    Public Property TaskTypeID() As Long
        Get
            Return m_lngTaskTypeID
        End Get
        Set(ByVal Value As Long)
            m_lngTaskTypeID = Value
        End Set
    End Property

#End Region

#Region "constructors"

    ''' <summary>
    ''' ValidateRI runs on the request info before CallerId and SitePath are read from it.
    ''' Initialize then resets the record fields to their unset values.
    ''' </summary>
    Public Sub New(ByVal Requestinfo As Common.EkRequestInformation)
        m_RequestInfo = Requestinfo
        Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        Initialize()
    End Sub
    Private Sub Initialize()
        ' An ID and parent of -1 mean not yet set. Title and description start empty, and the
        ' activity starts at None.
        m_lngTaskTypeID = m_clngInitial_Numeric
        m_strTaskTypeTitle = ""
        m_strTaskTypeDescription = ""
        m_lngParentTaskTypeID = m_clngInitial_Numeric
        m_bActive = False
        m_enActivity = Common.EkEnumeration.TaskTypeActivity.None
    End Sub
    ''' <summary>
    ''' Copies the six record fields from another instance through its properties. The request info,
    ''' caller ID and site stay as they are. A Nothing source leaves this instance unchanged.
    ''' </summary>
    Private Sub Clone(ByVal srcTaskType As EkTaskType)
        If Not (srcTaskType Is Nothing) Then
            With srcTaskType
                m_lngTaskTypeID = .TaskTypeID
                m_strTaskTypeTitle = .TaskTypeTitle
                m_strTaskTypeDescription = .TaskTypeDescription
                m_lngParentTaskTypeID = .ParentTaskTypeID
                m_bActive = .Active
                m_enActivity = .Activity
            End With
        End If

    End Sub

#End Region


#Region "Public"

    ''' <summary>
    ''' Maps bActive to an activity (True gives Active, False gives None) and leaves storage to
    ''' pAddTaskType. The new ID comes back through vntNewID. Any failure is rethrown as a plain
    ''' Exception with this method's name added to the message.
    ''' </summary>
    Public Function AddTaskType(ByVal strTaskTypeTitle As String _
                            , ByVal strTaskTypeDescription As String _
                            , ByVal lngParentTaskTypeID As Long _
                            , ByVal bActive As Boolean _
                            , ByRef vntNewID As Object _
                            ) As Boolean
        Try
            Return pAddTaskType(strTaskTypeTitle, strTaskTypeDescription, lngParentTaskTypeID, IIf(bActive, Common.EkEnumeration.TaskTypeActivity.Active, Common.EkEnumeration.TaskTypeActivity.None), vntNewID)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->AddTaskType]")
        End Try
    End Function

    ''' <summary>
    ''' Adds a category as a task type with an empty description, parent 0 and Active activity. It
    ''' has no Try block, so a failure message carries only the pAddTaskType tag.
    ''' </summary>
    Public Function AddTaskCategory(ByVal strTaskCategoryTitle As String _
                                , ByRef vntNewID As Object _
                                ) As Boolean
        Return pAddTaskType(strTaskCategoryTitle _
                            , m_cstrDefaultCategoryDescription _
                            , m_clngDefaultCategoryParentID _
                            , m_cenDefaultCategoryActivity _
                            , vntNewID)
    End Function

    ''' <summary>
    ''' Takes the title, description and active flag from the caller. It reads the stored record to
    ''' get the current activity and parent, so this method cannot change the parent. It then writes
    ''' through the data layer and records history for each item returned. It returns True or
    ''' throws; it never returns False.
    ''' </summary>
    Public Function UpdateTaskType(ByVal lngTaskTypeID As Long, ByVal strTaskTypeTitle As String, ByVal strTaskTypeDescription As String, ByVal bActive As Boolean) As Boolean
        Try
            Dim objContent As DataIO.EkContentRW
            Dim colRets As Collection
            Dim lngIndex As Long
            Dim bIsCategory As Boolean
            Dim objTaskHistory As EkTaskHistory

            UpdateTaskType = False

            m_lngTaskTypeID = lngTaskTypeID
            ' Title and description are trimmed here, the same way pAddTaskType trims them.
            m_strTaskTypeTitle = Trim(strTaskTypeTitle)
            m_strTaskTypeDescription = Trim(strTaskTypeDescription)
            m_bActive = bActive

            'Get old info
            Dim cOld As Collection

            ' Returns a Collection keyed by column name. If the lookup returns Nothing, the Item
            ' calls below throw, and the error is rethrown with this method's tag.
            cOld = GetTaskTypeByID(lngTaskTypeID)

            m_enActivity = CInt(cOld.Item(m_cstrTblTaskType_ColActive))

            ' Only None and Active are toggled by the flag. For example, stored None with bActive
            ' True becomes Active, and stored Active with False becomes None. Any other stored
            ' activity, such as Form, is kept as it is, and Active is forced to True even if the
            ' caller passed False.
            If m_enActivity = Common.EkEnumeration.TaskTypeActivity.None And m_bActive = True Then
                m_enActivity = Common.EkEnumeration.TaskTypeActivity.Active
            ElseIf m_enActivity = Common.EkEnumeration.TaskTypeActivity.Active And m_bActive = False Then
                m_enActivity = Common.EkEnumeration.TaskTypeActivity.None
            Else
                m_bActive = True
            End If

            ' Keeps the stored parent, so the parent ID passed earlier to add is preserved through
            ' updates.
            m_lngParentTaskTypeID = cOld.Item(m_cstrTblTaskType_ColParentID)

            'task types not allowed to be parents of other task types
            bIsCategory = (m_lngTaskTypeID = cOld.Item(m_cstrTblTaskType_ColTaskTypeID))

            'Update
            objContent = New DataIO.EkContentRW(m_RequestInfo)
            ' The data layer receives this instance with its updated fields, together with the
            ' category flag. It returns a collection whose items each become one history entry.
            colRets = objContent.UpdateTaskType(Me, bIsCategory)

            If Not (colRets Is Nothing) Then
                If colRets.Count > 0 Then
                    ' One EkTaskHistory is created only when there are items, and it is reused.
                    ' For each item, MakeHistoryObject fills it first and AddTaskHistory writes it
                    ' next, so the two calls must stay in this order.
                    objTaskHistory = New EkTaskHistory(m_RequestInfo)

                    For lngIndex = 1 To colRets.Count
                        ' Passes the current caller, the fixed code 13, the unset marker -1 and
                        ' the "[Not Specified]" text with each returned item.
                        objTaskHistory.MakeHistoryObject(colRets(lngIndex), m_iCallerId, 13, m_clngInitial_Numeric, m_cstrUnassignedTaskType)
                        objTaskHistory.AddTaskHistory()
                    Next lngIndex
                End If
            End If

            UpdateTaskType = True
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->UpdateTaskType]")
        End Try
    End Function

    ''' <summary>
    ''' Passes an empty description and bActive True. Through the toggle in UpdateTaskType, a stored
    ''' None category becomes Active, and a category with any other activity keeps it.
    ''' </summary>
    Public Function UpdateTaskCategory(ByVal lngTaskTypeID As Long, ByVal strTaskCategoryTitle As String) As Boolean
        Dim f As Boolean
        f = UpdateTaskType(lngTaskTypeID, strTaskCategoryTitle, m_cstrDefaultCategoryDescription, True)

        Return f
    End Function

    ''' <summary>
    ''' Deletes by ID through the data layer and writes history for each item it returns, in the
    ''' same pattern as UpdateTaskType. It returns True or throws.
    ''' </summary>
    Public Function DeleteTaskType(ByVal lngTaskTypeID As Long) As Boolean
        Try
            Dim objContent As DataIO.EkContentRW
            Dim colRets As Collection
            Dim lngIndex As Long
            Dim objTaskHistory As EkTaskHistory

            DeleteTaskType = False

            'Delete
            objContent = New DataIO.EkContentRW(m_RequestInfo)
            colRets = objContent.DeleteTaskType(lngTaskTypeID)

            ' A Nothing or empty result skips history writing but still counts as success.
            If Not (colRets Is Nothing) Then
                If colRets.Count > 0 Then
                    objTaskHistory = New EkTaskHistory(m_RequestInfo)

                    For lngIndex = 1 To colRets.Count
                        objTaskHistory.MakeHistoryObject(colRets(lngIndex), m_iCallerId, 13, m_clngInitial_Numeric, m_cstrUnassignedTaskType)
                        objTaskHistory.AddTaskHistory()
                    Next lngIndex
                End If
            End If

            DeleteTaskType = True
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->DeleteTaskType]")
        End Try
    End Function


    ''' <summary>
    ''' Each lookup below creates a fresh EkContentRW from the stored request info and returns its
    ''' collection as given, which may be Nothing or empty.
    ''' </summary>
    Public Function SelectAllCategory() As Collection
        Dim f As Collection = New DataIO.EkContentRW(m_RequestInfo).SelectAllCategory()
        Return f
    End Function

    ''' <summary>
    ''' CategoryID is passed straight to the data layer to choose which task types are returned.
    ''' </summary>
    Public Function SelectAllTaskTypes(ByVal CategoryID As Long) As Collection
        Dim f As Collection = New DataIO.EkContentRW(m_RequestInfo).SelectAllTaskType(CategoryID)
        Return f
    End Function
    Public Function GetTaskTypeByID(ByVal lngTaskTypeID As Long) As Collection
        Dim f As Collection = New DataIO.EkContentRW(m_RequestInfo).GetTaskTypeByID(lngTaskTypeID)
        Return f
    End Function

    Public Function GetCategoryById(ByVal categoryID As Long) As Collection
        Dim f As Collection = New DataIO.EkContentRW(m_RequestInfo).GetTaskCategoryById(categoryID)
        Return f
    End Function

    Public Function GetCategoryByTaskTypeID(ByVal lngTaskTypeID As Long) As Collection
        Dim f As Collection = New DataIO.EkContentRW(m_RequestInfo).GetCategoryByTaskTypeID(lngTaskTypeID)
        Return f
    End Function

#Region " Taskboard AJAX "
    ''' <summary>
    ''' colAllCategory items are collections keyed by column name, each with a nested
    ''' "all_task_type" collection. m_refMsg must expose GetMessage. The script declares aShownTask,
    ''' blnHasNotSpecified and aAllCategory. The page must call AddShownTaskID for each task row
    ''' before FillInShowTaskType, because the drop-down only lists the types and categories flagged
    ''' by those calls.
    ''' </summary>
    Public Function GetTaskTypeJS(ByVal colAllCategory As Collection, ByVal m_refMsg As Object) As String
        Try
            Dim sbCode As New Text.StringBuilder

            sbCode.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf)
            sbCode.Append("	<!--" & vbCrLf)
            sbCode.Append("var aShownTask =new Array;" & vbCrLf)
            sbCode.Append("var blnHasNotSpecified=false;" & vbCrLf)

            sbCode.Append("//Task Type Array Generation  " & vbCrLf)
            If CollectionNotEmpty(colAllCategory) Then
                'MUST, otherwise array is length 1 with one element NULL and "show all task type" will not work
                sbCode.Append("	var aAllCategory=new Array(" & colAllCategory.Count & ");" & vbCrLf)
                sbCode.Append("	var lngIndex;" & vbCrLf)
                Dim lngIndex As Long
                Dim colTaskType As Collection
                For lngIndex = 1 To colAllCategory.Count
                    ' The nested collection of this category's task types, under the key
                    ' "all_task_type".
                    colTaskType = colAllCategory(lngIndex)("all_task_type")

                    sbCode.Append("			var aCategoryItem=new Array(4);" & vbCrLf)
                    ' The ID is written unquoted as a numeric literal. Titles go through
                    ' JsStringLiteral so that quotes and markup in them cannot break the script.
                    sbCode.Append("			aCategoryItem[0]=" & colAllCategory(lngIndex)(m_cstrTblTaskType_ColTaskTypeID) & ";" & vbCrLf)
                    sbCode.Append("			aCategoryItem[1]=" & JsStringLiteral(colAllCategory(lngIndex)(m_cstrTblTaskType_ColTaskTypeTitle)) & ";" & vbCrLf)
                    If CollectionNotEmpty(colTaskType) Then
                        sbCode.Append("				var aAllTaskType=new Array();" & vbCrLf)
                        Dim colTaskTypeItem As Collection
                        Dim lngTaskTypeCount As Long = 0
                        ' Only active types are emitted, and lngTaskTypeCount keeps the script
                        ' array without gaps. For example, active, inactive, active gives entries
                        ' at indices 0 and 1.
                        For Each colTaskTypeItem In colTaskType
                            If CBool(colTaskTypeItem(m_cstrTblTaskType_ColActive)) = True Then
                                ' Each entry is [id, title, shown flag]. AddShownTaskID sets the
                                ' flag to true when a row of that type is on the page.
                                sbCode.Append("		aAllTaskType[" & lngTaskTypeCount & "]=[" & colTaskTypeItem(m_cstrTblTaskType_ColTaskTypeID) & "," & JsStringLiteral(colTaskTypeItem(m_cstrTblTaskType_ColTaskTypeTitle)) & ", false]; //false is for show task type drop down visibility" & vbCrLf)
                                lngTaskTypeCount = lngTaskTypeCount + 1
                            End If
                        Next colTaskTypeItem

                    Else
                        ' A single null stands for "no types", and client loops test [2][0] for
                        ' null before walking the array.
                        sbCode.Append("				var aAllTaskType=new Array(1);" & vbCrLf)
                        sbCode.Append("				aAllTaskType[0]=null;" & vbCrLf)
                    End If
                    sbCode.Append("			aCategoryItem[2]=aAllTaskType;" & vbCrLf)
                    sbCode.Append("			aCategoryItem[3]=false;		// for visibility of show task type drop down." & vbCrLf)
                    ' The category's raw activity value. FillInShowTaskType only lists categories
                    ' whose value is at most 1.
                    sbCode.Append("			aCategoryItem[4] = " & colAllCategory(lngIndex)(m_cstrTblTaskType_ColActive) & ";" & vbCrLf)
                    ' VB collections start at 1, so the category at position 1 goes to script
                    ' index 0.
                    sbCode.Append("			aAllCategory[" & lngIndex - 1 & "]=aCategoryItem;" & vbCrLf)
                Next lngIndex
            Else
                ' A single null stands for "no categories". AddShownTaskID and FillInShowTaskType
                ' test aAllCategory[0] before looping.
                sbCode.Append("	var aAllCategory=new Array(1);" & vbCrLf)
                sbCode.Append("	aAllCategory[0]=null;" & vbCrLf)
            End If

            ' Records a row ID and reads the type from the text after its last underscore. A
            ' trailing "NotS" sets blnHasNotSpecified. Otherwise, "row_42_7" gives type 7, which
            ' flags type 7 and its category as shown. A parsed value that is not positive is
            ' ignored.
            sbCode.Append("function AddShownTaskID(strID)" & vbCrLf)
            sbCode.Append("{" & vbCrLf)
            sbCode.Append("	var lngTaskType;" & vbCrLf)
            sbCode.Append("	var aSplit;" & vbCrLf)
            sbCode.Append("	var lngIndex;" & vbCrLf)
            sbCode.Append("	var lngIndex2;" & vbCrLf)
            sbCode.Append("	aShownTask[aShownTask.length]=strID;			" & vbCrLf)
            sbCode.Append("	aSplit=strID.split('_');" & vbCrLf)
            sbCode.Append("	if (""NotS""==aSplit[aSplit.length-1])" & vbCrLf)
            sbCode.Append("	{  " & vbCrLf)
            sbCode.Append("		blnHasNotSpecified=true;" & vbCrLf)
            sbCode.Append("	}" & vbCrLf)
            sbCode.Append(" else" & vbCrLf)
            sbCode.Append("	{" & vbCrLf)
            sbCode.Append("		lngTaskType=parseInt(aSplit[aSplit.length-1]);" & vbCrLf)
            sbCode.Append("		if ((lngTaskType>0) && (aAllCategory[0]!=null))" & vbCrLf)
            sbCode.Append("		{" & vbCrLf)
            sbCode.Append("			for (lngIndex=0; lngIndex<aAllCategory.length; lngIndex++)" & vbCrLf)
            sbCode.Append("			{" & vbCrLf)
            sbCode.Append("				if (aAllCategory[lngIndex][2][0]!=null) " & vbCrLf)
            sbCode.Append("				{" & vbCrLf)
            sbCode.Append("					for (lngIndex2=0; lngIndex2<aAllCategory[lngIndex][2].length; lngIndex2++)" & vbCrLf)
            sbCode.Append("					{	" & vbCrLf)
            sbCode.Append("						if (lngTaskType==aAllCategory[lngIndex][2][lngIndex2][0])" & vbCrLf)
            sbCode.Append("						{	" & vbCrLf)
            sbCode.Append("							aAllCategory[lngIndex][2][lngIndex2][2]=true;" & vbCrLf)
            sbCode.Append("							aAllCategory[lngIndex][3]=true;" & vbCrLf)
            sbCode.Append("						}" & vbCrLf)
            sbCode.Append("					}" & vbCrLf)
            sbCode.Append("				}" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("		}	" & vbCrLf)
            sbCode.Append("	}		" & vbCrLf)
            sbCode.Append("}	" & vbCrLf)

            ' IE is detected by document.all. The result chooses "block" rather than "table-row"
            ' when rows are shown, and it triggers the IE 5.5 check.
            sbCode.Append("function IsBrowserIE() {" & vbCrLf)
            sbCode.Append("	// document.all is an IE only property" & vbCrLf)
            sbCode.Append("	return (document.all ? true : false);" & vbCrLf)
            sbCode.Append("}		" & vbCrLf)

            sbCode.Append("		// Note: Some browsers (like Safari) do not support the select-elements' add" & vbCrLf)
            sbCode.Append("		// function, mySelectObject.options.add(myOption), so we must do this manually:" & vbCrLf)
            sbCode.Append("		function AddSelectOption(selObj, optObj) {" & vbCrLf)
            sbCode.Append("			if ((typeof(selObj.options.add)).toLowerCase() != 'undefined') {" & vbCrLf)
            sbCode.Append("				selObj.options.add(optObj);" & vbCrLf)
            sbCode.Append("			} else {" & vbCrLf)
            sbCode.Append("				selObj.options[selObj.options.length] = optObj;" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("		}" & vbCrLf)

            ' Adds "all" with value 0, then "not specified" with value -1 if any such row was
            ' recorded, then one option group per flagged category that holds its flagged types.
            sbCode.Append("function FillInShowTaskType()" & vbCrLf)
            sbCode.Append("{" & vbCrLf)
            sbCode.Append("	var lngIndex;" & vbCrLf)
            sbCode.Append("	var newElem=document.createElement(""OPTION"");			" & vbCrLf)
            sbCode.Append("	newElem.value=0;" & vbCrLf)
            ' Message text is encoded like the titles, so translated strings with quotes stay
            ' valid script.
            sbCode.Append("	newElem.text=" & JsStringLiteral(m_refMsg.GetMessage("dd all")) & ";" & vbCrLf)
            sbCode.Append("AddSelectOption(document.getElementById(""show_task_type""), newElem);" & vbCrLf)

            sbCode.Append("	if (true==blnHasNotSpecified)" & vbCrLf)
            sbCode.Append("	{  " & vbCrLf)
            sbCode.Append("		var newElem=document.createElement(""OPTION"");" & vbCrLf)
            sbCode.Append("		newElem.value=-1;" & vbCrLf)
            sbCode.Append("		newElem.text='[' + " & JsStringLiteral(m_refMsg.GetMessage("dd not specified")) & " + ']';" & vbCrLf)
            sbCode.Append("AddSelectOption(document.getElementById(""show_task_type""), newElem);" & vbCrLf)
            sbCode.Append("	}" & vbCrLf)
            sbCode.Append("	if (aAllCategory[0]!=null)" & vbCrLf)
            sbCode.Append("	{  " & vbCrLf)
            sbCode.Append("		for (lngIndex=0; lngIndex<aAllCategory.length; lngIndex++)" & vbCrLf)
            sbCode.Append("		{		" & vbCrLf)
            sbCode.Append("			if (true==aAllCategory[lngIndex][3] && aAllCategory[lngIndex][4] <= 1)  //if category will display" & vbCrLf)
            sbCode.Append("			{  " & vbCrLf)

            sbCode.Append("					var newOptGroup=document.createElement(""OPTGROUP"");" & vbCrLf)
            sbCode.Append("					newOptGroup.label=aAllCategory[lngIndex][1];" & vbCrLf)

            ' Under IE 5.5, flagged types are appended directly to the select with a trailing
            ' space, without an option group. All other browsers get the grouped form below.
            sbCode.Append("                 var is55=false;" & vbCrLf)
            sbCode.Append("                 if (true==IsBrowserIE())" & vbCrLf)
            sbCode.Append("                 {" & vbCrLf)
            sbCode.Append("                 var ua=window.navigator.userAgent.toLowerCase();" & vbCrLf)
            sbCode.Append("                 var pIE=ua.indexOf(""msie "");" & vbCrLf)
            sbCode.Append("                 var ver=parseFloat(ua.substring(pIE + 5)) ;" & vbCrLf)
            sbCode.Append("                 is55=(ver==5.5);" & vbCrLf)
            sbCode.Append("                 }" & vbCrLf)

            sbCode.Append("                 if (true==is55) " & vbCrLf)
            sbCode.Append("                 {" & vbCrLf)
            sbCode.Append("                 for (lngIndex2=0; lngIndex2<aAllCategory[lngIndex][2].length; lngIndex2++)" & vbCrLf)
            sbCode.Append("                 {  " & vbCrLf)
            sbCode.Append("                 if (true==aAllCategory[lngIndex][2][lngIndex2][2]) " & vbCrLf)
            sbCode.Append("                 {  " & vbCrLf)
            sbCode.Append("                 var newElem=document.createElement(""OPTION"");" & vbCrLf)
            sbCode.Append("                 newElem.value=aAllCategory[lngIndex][2][lngIndex2][0]; " & vbCrLf)
            sbCode.Append("                 newElem.appendChild(document.createTextNode(aAllCategory[lngIndex][2][lngIndex2][1]+"" ""));						" & vbCrLf)
            sbCode.Append("                 //newOptGroup.appendChild(newElem);	" & vbCrLf)
            sbCode.Append("                 document.forms[0].show_task_type.appendChild(newElem);	" & vbCrLf)
            sbCode.Append("                 }" & vbCrLf)
            sbCode.Append("                 }				" & vbCrLf)
            sbCode.Append("                 }" & vbCrLf)
            sbCode.Append("                 else" & vbCrLf)
            sbCode.Append("                 {" & vbCrLf)
            sbCode.Append("					for (lngIndex2=0; lngIndex2<aAllCategory[lngIndex][2].length; lngIndex2++)" & vbCrLf)
            sbCode.Append("					{  " & vbCrLf)
            sbCode.Append("						if (true==aAllCategory[lngIndex][2][lngIndex2][2]) " & vbCrLf)
            sbCode.Append("						{  " & vbCrLf)
            sbCode.Append("							var newElem=document.createElement(""OPTION"");" & vbCrLf)
            sbCode.Append("							newElem.value=aAllCategory[lngIndex][2][lngIndex2][0]  ;" & vbCrLf)
            sbCode.Append("							newElem.appendChild(document.createTextNode(aAllCategory[lngIndex][2][lngIndex2][1]));						" & vbCrLf)
            sbCode.Append("							newOptGroup.appendChild(newElem);	" & vbCrLf)
            sbCode.Append("						}" & vbCrLf)
            sbCode.Append("					}" & vbCrLf)
            sbCode.Append("					document.forms[0].show_task_type.appendChild(newOptGroup);																								" & vbCrLf)
            sbCode.Append("			    }					" & vbCrLf)
            sbCode.Append("			}					" & vbCrLf)
            sbCode.Append("		}" & vbCrLf)
            sbCode.Append("	}					" & vbCrLf)
            sbCode.Append("}" & vbCrLf)
            ' Shows or hides every recorded row according to the selected value: below 0 shows
            ' only "NotS" rows, 0 shows all rows, and any other value shows rows whose trailing
            ' number matches it. Row IDs missing from the page are skipped. The function returns
            ' false if no rows were recorded.
            sbCode.Append("function RefreshTasksWithTaskType()" & vbCrLf)
            sbCode.Append("{" & vbCrLf)
            sbCode.Append("	var lngTaskType;" & vbCrLf)
            sbCode.Append("	var lngIndex;" & vbCrLf)
            sbCode.Append("	var aSplit;" & vbCrLf)
            sbCode.Append("        if (aShownTask.length <= 0) " & vbCrLf)
            sbCode.Append("	{" & vbCrLf)
            sbCode.Append("		return false;" & vbCrLf)
            sbCode.Append("	}" & vbCrLf)
            sbCode.Append("	lngTaskType=document.getElementById(""show_task_type"").value;" & vbCrLf)
            sbCode.Append("	for (lngIndex=0; lngIndex<aShownTask.length;lngIndex++)" & vbCrLf)
            sbCode.Append("	{ " & vbCrLf)
            sbCode.Append("		aSplit= aShownTask[lngIndex].split('_');" & vbCrLf)
            ' The select value is a string, and these comparisons convert it to a number. For
            ' example, "-1" < 0 is true, and "7" == 7 matches a row ending in "_7".
            sbCode.Append("		if (lngTaskType<0 )			//Not specified" & vbCrLf)
            sbCode.Append("		{  " & vbCrLf)
            sbCode.Append("			if (""NotS""==aSplit[aSplit.length-1])" & vbCrLf)
            sbCode.Append("			{" & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = (true==IsBrowserIE()? ""block"":""table-row"");}" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("        else" & vbCrLf)
            sbCode.Append("			{" & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = ""none"";}" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("		}" & vbCrLf)
            sbCode.Append("		else if (0==lngTaskType)	//Show ALL" & vbCrLf)
            sbCode.Append("		{" & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = (true==IsBrowserIE()? ""block"":""table-row"");}" & vbCrLf)
            sbCode.Append("		}" & vbCrLf)
            sbCode.Append("		else	//Show Only the task type selected" & vbCrLf)
            sbCode.Append("		{		" & vbCrLf)
            sbCode.Append("			if (""NotS""==aSplit[aSplit.length-1])" & vbCrLf)
            sbCode.Append("			{" & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = ""none"";}" & vbCrLf)
            sbCode.Append("			}									" & vbCrLf)
            sbCode.Append("			else if (lngTaskType==parseInt(aSplit[aSplit.length-1]))" & vbCrLf)
            sbCode.Append("			{  " & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = (true==IsBrowserIE()? ""block"":""table-row"");}" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("         else" & vbCrLf)
            sbCode.Append("			{" & vbCrLf)
            sbCode.Append("             if (document.getElementById(aShownTask[lngIndex]))")
            sbCode.Append(" {document.getElementById(aShownTask[lngIndex]).style.display = ""none"";}" & vbCrLf)
            sbCode.Append("			}" & vbCrLf)
            sbCode.Append("		}" & vbCrLf)
            sbCode.Append("	}			" & vbCrLf)
            sbCode.Append("}" & vbCrLf)
            sbCode.Append("       //-->" & vbCrLf)
            sbCode.Append("</script>" & vbCrLf)
            sbCode.Append("<!-- end: task type -->" & vbCrLf)

            GetTaskTypeJS = sbCode.ToString()
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->GetTaskTypeJS]")
        End Try
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string. JavaScriptStringEncode with True
    ''' escapes the text and wraps it in double quotes, giving a complete script literal.
    ''' </summary>
    Private Function JsStringLiteral(ByVal value As Object) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(value), True)
    End Function

    ''' <summary>
    ''' False for both Nothing and a zero count, so callers need only one test before indexing from
    ''' 1.
    ''' </summary>
    Private Function CollectionNotEmpty(ByVal colCollection As Collection) As Boolean
        Try
            If Not (colCollection Is Nothing) Then
                If (colCollection.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->CollectionNotEmpty]")
        End Try
    End Function

#End Region


#End Region

#Region "Private"
    ''' <summary>
    ''' The shared add path for task types and categories. It trims the text, fills the instance
    ''' fields, derives Active from the activity and passes Me to the data layer. It returns True or
    ''' throws.
    ''' </summary>
    Private Function pAddTaskType(ByVal strTaskTypeTitle As String _
                              , ByVal strTaskTypeDescription As String _
                              , ByVal lngParentTaskTypeID As Long _
                              , ByVal enActivity As Common.EkEnumeration.TaskTypeActivity _
                              , ByRef vntNewID As Object _
                              ) As Boolean
        Dim lngNewID As Long
        Try
            Dim objContent As DataIO.EkContentRW

            pAddTaskType = False

            m_strTaskTypeTitle = Trim(strTaskTypeTitle)
            m_strTaskTypeDescription = Trim(strTaskTypeDescription)
            m_lngParentTaskTypeID = lngParentTaskTypeID
            m_bActive = (enActivity <> Common.EkEnumeration.TaskTypeActivity.None)  'Made active if not added as inactive category or task type
            m_enActivity = enActivity

            objContent = New DataIO.EkContentRW(m_RequestInfo)
            ' lngNewID starts at 0. Whatever value the data layer leaves in it is copied to the
            ' caller's Object argument.
            Call objContent.AddTaskType(Me, lngNewID)

            vntNewID = lngNewID

            pAddTaskType = True
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->pAddTaskType]")
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the task types stored with the given activity. If there are none and the activity is
    ''' Form, FormPrototype or FormTask, it first creates a form-submission category and then a
    ''' prototype and a task under it. After that it queries again. For other activities, an empty
    ''' result or Nothing is returned as it is.
    ''' </summary>
    Public Overloads Function GetTaskTypeByActivity(ByVal enActivity As Common.EkEnumeration.TaskTypeActivity) As Collection
        Dim i As Long
        Dim lngNewID As Object = Nothing
        Dim lngTaskTypeID As Long
        Dim cCategory As Collection

        Try
            Dim objContentRW As New DataIO.EkContentRW(m_RequestInfo)
            cCategory = objContentRW.GetTaskTypeByActivity(enActivity)

            If (IsNothing(cCategory)) OrElse (cCategory.Count = 0) Then
                If ((Common.EkEnumeration.TaskTypeActivity.Form = enActivity) _
                    Or (Common.EkEnumeration.TaskTypeActivity.FormPrototype = enActivity) _
                    Or (Common.EkEnumeration.TaskTypeActivity.FormTask = enActivity)) Then

                    'Create Form Submission Task Category
                    If pAddTaskType("Form Submission Task Category", m_cstrDefaultCategoryDescription, m_clngDefaultCategoryParentID, Common.EkEnumeration.TaskTypeActivity.Form, lngNewID) Then

                        ' The prototype and task are created only when the category's new ID is
                        ' numeric. The ID is kept in i and used as the parent of both.
                        If Common.EkFunctions.IsNumeric(lngNewID) Then
                            i = CInt(lngNewID)

                            'Create Form Submission Task Prototype
                            If pAddTaskType("Form Submission Task Prototype", "Prototypical task used to create form submission tasks.", i, Common.EkEnumeration.TaskTypeActivity.FormPrototype, lngNewID) Then
                                lngTaskTypeID = CInt(lngNewID)
                            End If

                            'Create Form Submission Task
                            If pAddTaskType("Form Submission Task", "Task automatically created when form data is submitted.", i, Common.EkEnumeration.TaskTypeActivity.FormTask, lngNewID) Then
                                lngTaskTypeID = CInt(lngNewID)
                            End If
                        End If

                    End If

                    'Requery the data
                    cCategory = objContentRW.GetTaskTypeByActivity(enActivity)
                End If
            End If
            objContentRW = Nothing
            ' Returns the second query's result after seeding, or the first result when no seeding
            ' was needed.
            Return cCategory
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkTaskType->GetTaskTypeByActivity]")
        End Try
    End Function

End Class
