' Carries the descriptive and file-reference data of one XML configuration: identity, title and
' description, XSLT and schema references, creation and edit dates with their display strings,
' editor identity, and physical and logical paths. Every property is a direct get/set over a
' field, with no parsing, trimming or validation, so any string, including Nothing, is stored as
' assigned. The fields are Protected, so derived classes can read and write them without going
' through the properties. Option Strict On means any code added here must convert explicitly,
' including reads of the two Object-typed fields.
Option Strict On
Option Explicit On

<Serializable()> Public Class XmlConfigData
    ' Data element of the class.
    Protected m_intCollectionId As Long
    Protected m_strCollectionTitle As String = ""
    Protected m_strCOllectionDescription As String = ""
    Protected m_strEditXslt As String = ""
    Protected m_strSaveXslt As String = ""
    Protected m_strXslt1 As String = ""
    Protected m_strXslt2 As String = ""
    Protected m_strXslt3 As String = ""
    Protected m_strXslt4 As String = ""
    Protected m_strXslt5 As String = ""
    Protected m_strXmlSchema As String = ""
    Protected m_strXmlNameSpace As String = ""
    Protected m_strXmlAdvConfig As String = ""
    ''' <summary>
    ''' No property in this class exposes this field, and DateCreated reads the string field
    ''' instead. Only derived code can set it, but binary serialization still stores it.
    ''' </summary>
    Protected m_dtDateCreated As Date = Date.MinValue
    ''' <summary>
    ''' These creation-date strings are independent of the Date field above, and setting one does
    ''' not update the others.
    ''' </summary>
    Protected m_strDateCreated As String = ""
    Protected m_strDisplayDateCreated As String = ""
    ''' <summary>
    ''' Stays at Date.MinValue until it is assigned. DisplayLastEditDate is not derived from it.
    ''' </summary>
    Protected m_dtLastEditDate As Date = Date.MinValue
    Protected m_strDisplayLastEditDate As String = ""
    Protected m_intUserId As Long = 0
    Protected m_strEditorFname As String = ""
    Protected m_strEditorLname As String = ""
    Protected m_strPhysicalPath As String = ""
    Protected m_strLogicalPath As String = ""
    Protected m_strDefaultXslt As String = ""
    Protected m_strPackageXslt As String = ""
    Protected m_strPackageDisplayXslt As String = ""
    Protected m_strDesignStyleSheet As String = ""
    ''' <summary>
    ''' Binary serialization does not honour XmlIgnore, so under the Serializable attribute this
    ''' field is still written, and whatever object it holds must itself be serializable.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Protected m_objPhysPathComplete As Object = Nothing
    <System.Xml.Serialization.XmlIgnore()> Protected m_objLogicalPathComplete As Object = Nothing
    ''' <summary>
    ''' Setting this flag has no effect on any other instance.
    ''' </summary>
    Protected m_isDefault As Boolean = False ' by default Is not Default
    Protected m_strFieldList As String = "" ' No metadata by default.

    Public Property Id() As Long
        Get
            Return m_intCollectionId
        End Get
        Set(ByVal Value As Long)
            m_intCollectionId = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return m_strCollectionTitle
        End Get
        Set(ByVal Value As String)
            m_strCollectionTitle = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_strCOllectionDescription
        End Get
        Set(ByVal Value As String)
            m_strCOllectionDescription = Value
        End Set
    End Property
    Public Property EditXslt() As String
        Get
            Return m_strEditXslt
        End Get
        Set(ByVal Value As String)
            m_strEditXslt = Value
        End Set
    End Property
    Public Property SaveXslt() As String
        Get
            Return m_strSaveXslt
        End Get
        Set(ByVal Value As String)
            m_strSaveXslt = Value
        End Set
    End Property
    ''' <summary>
    ''' These are five separate slots with no indexed access, so code that walks them must name each
    ''' property.
    ''' </summary>
    Public Property Xslt1() As String
        Get
            Return m_strXslt1
        End Get
        Set(ByVal Value As String)
            m_strXslt1 = Value
        End Set
    End Property
    Public Property Xslt2() As String
        Get
            Return m_strXslt2
        End Get
        Set(ByVal Value As String)
            m_strXslt2 = Value
        End Set
    End Property
    Public Property Xslt3() As String
        Get
            Return m_strXslt3
        End Get
        Set(ByVal Value As String)
            m_strXslt3 = Value
        End Set
    End Property
    Public Property Xslt4() As String
        Get
            Return m_strXslt4
        End Get
        Set(ByVal Value As String)
            m_strXslt4 = Value
        End Set
    End Property
    Public Property Xslt5() As String
        Get
            Return m_strXslt5
        End Get
        Set(ByVal Value As String)
            m_strXslt5 = Value
        End Set
    End Property
    Public Property XmlSchema() As String
        Get
            Return m_strXmlSchema
        End Get
        Set(ByVal Value As String)
            m_strXmlSchema = Value
        End Set
    End Property
    Public Property XmlNameSpace() As String
        Get
            Return m_strXmlNameSpace
        End Get
        Set(ByVal Value As String)
            m_strXmlNameSpace = Value
        End Set
    End Property
    Public Property XmlAdvConfig() As String
        Get
            Return m_strXmlAdvConfig
        End Get
        Set(ByVal Value As String)
            m_strXmlAdvConfig = Value
        End Set
    End Property
    ''' <summary>
    ''' This property is a String over m_strDateCreated, not the Date field, so no date parsing or
    ''' formatting happens on get or set.
    ''' </summary>
    Public Property DateCreated() As String
        Get
            Return m_strDateCreated
        End Get
        Set(ByVal Value As String)
            m_strDateCreated = Value
        End Set
    End Property
    Public Property DisplayDateCreated() As String
        Get
            Return m_strDisplayDateCreated
        End Get
        Set(ByVal Value As String)
            m_strDisplayDateCreated = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike DateCreated, this property is typed Date. It is set separately from
    ''' DisplayLastEditDate, so a caller changing one must update the other to keep them matching.
    ''' </summary>
    Public Property LastEditDate() As Date
        Get
            Return m_dtLastEditDate
        End Get
        Set(ByVal Value As Date)
            m_dtLastEditDate = Value
        End Set
    End Property
    Public Property DisplayLastEditDate() As String
        Get
            Return m_strDisplayLastEditDate
        End Get
        Set(ByVal Value As String)
            m_strDisplayLastEditDate = Value
        End Set
    End Property
    Public Property UserId() As Long
        Get
            Return m_intUserId
        End Get
        Set(ByVal Value As Long)
            m_intUserId = Value
        End Set
    End Property
    ''' <summary>
    ''' The editor names and UserId are stored independently, and setting UserId does not look up or
    ''' refresh these names.
    ''' </summary>
    Public Property EditorFirstName() As String
        Get
            Return m_strEditorFname
        End Get
        Set(ByVal Value As String)
            m_strEditorFname = Value
        End Set
    End Property
    Public Property EditorLastName() As String
        Get
            Return m_strEditorLname
        End Get
        Set(ByVal Value As String)
            m_strEditorLname = Value
        End Set
    End Property
    ''' <summary>
    ''' PhysicalPath is set separately from PhysPathComplete, so changing this string leaves
    ''' PhysPathComplete as it was. The same holds for LogicalPath and LogicalPathComplete.
    ''' </summary>
    Public Property PhysicalPath() As String
        Get
            Return m_strPhysicalPath
        End Get
        Set(ByVal Value As String)
            m_strPhysicalPath = Value
        End Set
    End Property
    Public Property LogicalPath() As String
        Get
            Return m_strLogicalPath
        End Get
        Set(ByVal Value As String)
            m_strLogicalPath = Value
        End Set
    End Property
    Public Property DefaultXslt() As String
        Get
            Return m_strDefaultXslt
        End Get
        Set(ByVal Value As String)
            m_strDefaultXslt = Value
        End Set
    End Property
    Public Property PackageXslt() As String
        Get
            Return m_strPackageXslt
        End Get
        Set(ByVal Value As String)
            m_strPackageXslt = Value
        End Set
    End Property
    Public Property PackageDisplayXslt() As String
        Get
            Return m_strPackageDisplayXslt
        End Get
        Set(ByVal Value As String)
            m_strPackageDisplayXslt = Value
        End Set
    End Property
    Public Property DesignStyleSheet() As String
        Get
            Return m_strDesignStyleSheet
        End Get
        Set(ByVal Value As String)
            m_strDesignStyleSheet = Value
        End Set
    End Property
    ''' <summary>
    ''' Marked XmlIgnore, so XmlSerializer output omits it and a round trip through XML leaves it
    ''' Nothing. Because it is typed Object, code under Option Strict must cast the value it reads.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property PhysPathComplete() As Object
        Get
            Return m_objPhysPathComplete
        End Get
        Set(ByVal Value As Object)
            m_objPhysPathComplete = Value
        End Set
    End Property
    ''' <summary>
    ''' Treated the same as PhysPathComplete: it is left out of XML output and typed Object, so it
    ''' holds whatever the caller stored.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property LogicalPathComplete() As Object
        Get
            Return m_objLogicalPathComplete
        End Get
        Set(ByVal Value As Object)
            m_objLogicalPathComplete = Value
        End Set
    End Property
    Public Property IsDefault() As Boolean
        Get
            Return m_isDefault
        End Get
        Set(ByVal Value As Boolean)
            m_isDefault = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a single string, and this class never splits it into individual fields.
    ''' </summary>
    Public Property FieldList() As String
        Get
            Return m_strFieldList
        End Get
        Set(ByVal Value As String)
            m_strFieldList = Value
        End Set
    End Property
End Class
