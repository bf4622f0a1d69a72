' Models custom properties in two layers. CustomPropertyData defines a property: its name, data
' type, style, the object type it applies to, language and editable/enabled flags, with a list of
' CustomPropertyItemData values, each marked default or not. CustomPropertyObjectData records that
' property applied to one object (ObjectId plus PropertyId), with its own list of
' CustomPropertyObjectItemData values. Callers build either one with the parameterised constructor
' and then call AddItem once per value; AddItem appends in call order and checks neither
' duplicates nor data type. Items lists start empty, but the Items setter accepts any list
' reference, including Nothing, after which AddItem throws a NullReferenceException.
Imports System.Collections.Generic
Imports Jallavik.Cms.Common.EkEnumeration

Namespace Common


    <Serializable()> _
    Public Class CustomPropertyData
        Private _PropertyId As Long
        Private _CmsObjectType As CustomPropertyObjectType
        Private _LanguageId As Int32
        Private _PropertyName As String
        Private _PropertyDataType As CustomPropertyItemDataType
        Private _PropertyStyleType As CustomPropertyStyleType
        Private _IsEditable As Boolean
        Private _IsEnabled As Boolean
        ''' <summary>
        ''' The list is created with the instance, so Items is an empty list rather than Nothing
        ''' right after construction, and AddItem works straight away.
        ''' </summary>
        Private _Items As New List(Of CustomPropertyItemData)

        ''' <summary>
        ''' This leaves every field at its type default: PropertyId and LanguageId 0, PropertyName
        ''' Nothing, both flags False, and each enum at its zero value.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Only the four given fields are set, in the order name, data type, object type, language.
        ''' PropertyId, PropertyStyleType, IsEditable and IsEnabled keep their defaults (0, zero
        ''' enum value, False, False) until a caller assigns them.
        ''' </summary>
        Public Sub New(ByVal propertyName As String, ByVal propertyDataType As CustomPropertyItemDataType, ByVal cmsObjectType As CustomPropertyObjectType, ByVal languageId As Int32)
            _PropertyName = propertyName
            _CmsObjectType = cmsObjectType
            _LanguageId = languageId
            _PropertyDataType = propertyDataType
        End Sub

        Public Property PropertyId() As Long
            Get
                Return _PropertyId
            End Get
            Set(ByVal Value As Long)
                _PropertyId = Value
            End Set
        End Property
        Public Property CmsObjectType() As CustomPropertyObjectType
            Get
                Return _CmsObjectType
            End Get
            Set(ByVal Value As CustomPropertyObjectType)
                _CmsObjectType = Value
            End Set
        End Property
        Public Property LanguageId() As Int32
            Get
                Return _LanguageId
            End Get
            Set(ByVal Value As Int32)
                _LanguageId = Value
            End Set
        End Property

        Public Property PropertyName() As String
            Get
                Return _PropertyName
            End Get
            Set(ByVal Value As String)
                _PropertyName = Value
            End Set
        End Property
        Public Property PropertyDataType() As CustomPropertyItemDataType
            Get
                Return _PropertyDataType
            End Get
            Set(ByVal Value As CustomPropertyItemDataType)
                _PropertyDataType = Value
            End Set
        End Property
        ''' <summary>
        ''' The getter hands out the live list, so adding to it directly has the same effect as
        ''' AddItem. The setter stores the given reference as is, replacing the current list.
        ''' </summary>
        Public Property Items() As List(Of CustomPropertyItemData)
            Get
                Return _Items
            End Get
            Set(ByVal Value As List(Of CustomPropertyItemData))
                _Items = Value
            End Set
        End Property

        Public Property IsEditable() As Boolean
            Get
                Return _IsEditable
            End Get
            Set(ByVal Value As Boolean)
                _IsEditable = Value
            End Set
        End Property
        Public Property IsEnabled() As Boolean
            Get
                Return _IsEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsEnabled = Value
            End Set
        End Property
        Public Property PropertyStyleType() As CustomPropertyStyleType
            Get
                Return _PropertyStyleType
            End Get
            Set(ByVal Value As CustomPropertyStyleType)
                _PropertyStyleType = Value
            End Set
        End Property

        ''' <summary>
        ''' This wraps the value and flag in a new item and appends it. For example, AddItem("Red",
        ''' True) then AddItem("Blue", False) gives Items(0) = "Red" marked default and Items(1) =
        ''' "Blue". The new item's PropertyId and LanguageId stay 0 and are not copied from this
        ''' definition. Several items may be marked default at once.
        ''' </summary>
        Public Sub AddItem(ByVal value As Object, ByVal isDefault As Boolean)
            _Items.Add(New CustomPropertyItemData(value, isDefault))
        End Sub
    End Class

    ''' <summary>
    ''' This type has no parameterless constructor, so every instance starts from a value and a
    ''' default flag.
    ''' </summary>
    <Serializable()> _
    Public Class CustomPropertyItemData
        Private _PropertyId As Long
        ''' <summary>
        ''' The field is Long while the LanguageId property is Int32. The only code here that writes
        ''' it is the Int32 setter, so any value stored that way fits when the getter narrows it
        ''' back.
        ''' </summary>
        Private _LanguageId As Long
        ''' <summary>
        ''' This is typed Object, so any value is accepted and stored as given, whatever
        ''' PropertyDataType says.
        ''' </summary>
        Private _PropertyValue As Object
        Private _IsDefault As Boolean

        Public Sub New(ByVal propertyValue As Object, ByVal isDefault As Boolean)
            _PropertyValue = propertyValue
            _IsDefault = isDefault
        End Sub

        Public Property PropertyId() As Long
            Get
                Return _PropertyId
            End Get
            Set(ByVal Value As Long)
                _PropertyId = Value
            End Set
        End Property
        Public Property LanguageId() As Int32
            Get
                Return _LanguageId
            End Get
            Set(ByVal Value As Int32)
                _LanguageId = Value
            End Set
        End Property
        Public Property PropertyValue() As Object
            Get
                Return _PropertyValue
            End Get
            Set(ByVal Value As Object)
                _PropertyValue = Value
            End Set
        End Property
        Public Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal Value As Boolean)
                _IsDefault = Value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' This repeats the definition's fields and adds ObjectId, for the object the property is
    ''' applied to, and ObjectPropertyId, an id of its own that no constructor sets.
    ''' </summary>
    <Serializable()> _
    Public Class CustomPropertyObjectData
        Private _ObjectPropertyId As Long
        Private _ObjectId As Long
        Private _CmsObjectType As CustomPropertyObjectType
        Private _LanguageId As Int32
        Private _PropertyId As Long
        Private _PropertyName As String
        Private _PropertyDataType As CustomPropertyItemDataType
        Private _PropertyStyleType As CustomPropertyStyleType
        Private _IsEditable As Boolean
        Private _IsEnabled As Boolean
        ''' <summary>
        ''' As in CustomPropertyData, the list exists from construction, so Items starts empty
        ''' rather than Nothing.
        ''' </summary>
        Private _Items As New List(Of CustomPropertyObjectItemData)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Inside this constructor the parameter PropertyId shadows the property of the same name,
        ''' so the assignment to _PropertyId reads the argument. PropertyName, PropertyDataType,
        ''' PropertyStyleType, the flags and ObjectPropertyId stay at their defaults.
        ''' </summary>
        Public Sub New(ByVal objectId As Long, ByVal languageId As Int32, ByVal PropertyId As Long, ByVal cmsObjectType As CustomPropertyObjectType)
            _ObjectId = objectId
            _LanguageId = languageId
            _CmsObjectType = cmsObjectType
            _PropertyId = PropertyId
        End Sub

        Public Property ObjectPropertyId() As Long
            Get
                Return _ObjectPropertyId
            End Get
            Set(ByVal Value As Long)
                _ObjectPropertyId = Value
            End Set
        End Property

        Public Property ObjectId() As Long
            Get
                Return _ObjectId
            End Get
            Set(ByVal Value As Long)
                _ObjectId = Value
            End Set
        End Property

        Public Property PropertyId() As Long
            Get
                Return _PropertyId
            End Get
            Set(ByVal Value As Long)
                _PropertyId = Value
            End Set
        End Property
        Public Property CmsObjectType() As CustomPropertyObjectType
            Get
                Return _CmsObjectType
            End Get
            Set(ByVal Value As CustomPropertyObjectType)
                _CmsObjectType = Value
            End Set
        End Property
        Public Property LanguageId() As Int32
            Get
                Return _LanguageId
            End Get
            Set(ByVal Value As Int32)
                _LanguageId = Value
            End Set
        End Property
        Public Property PropertyName() As String
            Get
                Return _PropertyName
            End Get
            Set(ByVal Value As String)
                _PropertyName = Value
            End Set
        End Property
        Public Property PropertyDataType() As CustomPropertyItemDataType
            Get
                Return _PropertyDataType
            End Get
            Set(ByVal Value As CustomPropertyItemDataType)
                _PropertyDataType = Value
            End Set
        End Property

        Public Property Items() As List(Of CustomPropertyObjectItemData)
            Get
                Return _Items
            End Get
            Set(ByVal Value As List(Of CustomPropertyObjectItemData))
                _Items = Value
            End Set
        End Property

        Public Property IsEditable() As Boolean
            Get
                Return _IsEditable
            End Get
            Set(ByVal Value As Boolean)
                _IsEditable = Value
            End Set
        End Property
        Public Property IsEnabled() As Boolean
            Get
                Return _IsEnabled
            End Get
            Set(ByVal Value As Boolean)
                _IsEnabled = Value
            End Set
        End Property
        Public Property PropertyStyleType() As CustomPropertyStyleType
            Get
                Return _PropertyStyleType
            End Get
            Set(ByVal Value As CustomPropertyStyleType)
                _PropertyStyleType = Value
            End Set
        End Property
        ''' <summary>
        ''' This appends an item with only PropertyValue set. Its ObjectId, PropertyId,
        ''' CmsObjectType and LanguageId are not copied from this object. For example, after New(42,
        ''' 1, 7, t) and AddItem("x"), Items(0).ObjectId is 0, not 42, unless the caller sets it.
        ''' </summary>
        Public Sub AddItem(ByVal value As Object)
            _Items.Add(New CustomPropertyObjectItemData(value))
        End Sub
    End Class

    ''' <summary>
    ''' Unlike CustomPropertyItemData, this type has a parameterless constructor, and it carries its
    ''' own ObjectId, PropertyId, object type and language fields, all 0 or zero value until set.
    ''' </summary>
    <Serializable()> _
    Public Class CustomPropertyObjectItemData
        Private _PropertyId As Long
        Private _ObjectId As Long
        Private _CmsObjectType As CustomPropertyObjectType
        Private _LanguageId As Int32
        Private _PropertyValue As Object

        Public Sub New()

        End Sub

        Public Sub New(ByVal propertyValue As Object)
            _PropertyValue = propertyValue
        End Sub

        Public Property ObjectId() As Long
            Get
                Return _ObjectId
            End Get
            Set(ByVal Value As Long)
                _ObjectId = Value
            End Set
        End Property

        Public Property PropertyId() As Long
            Get
                Return _PropertyId
            End Get
            Set(ByVal Value As Long)
                _PropertyId = Value
            End Set
        End Property
        Public Property CmsObjectType() As CustomPropertyObjectType
            Get
                Return _CmsObjectType
            End Get
            Set(ByVal Value As CustomPropertyObjectType)
                _CmsObjectType = Value
            End Set
        End Property
        Public Property LanguageId() As Int32
            Get
                Return _LanguageId
            End Get
            Set(ByVal Value As Int32)
                _LanguageId = Value
            End Set
        End Property
        Public Property PropertyValue() As Object
            Get
                Return _PropertyValue
            End Get
            Set(ByVal Value As Object)
                _PropertyValue = Value
            End Set
        End Property

    End Class

End Namespace
