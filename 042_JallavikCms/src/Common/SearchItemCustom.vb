' Describes one custom search criterion as an XML-serializable record. It has a name and ID, a
' SearchStyle, side-by-side bounds for text, dates, numbers and strings, and separate search-type
' enums for text, compare and min-max matching.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
    <XmlRootAttribute()> _
    Public Class SearchItemCustom

#Region "Constructors"

		Public Sub New()
            Me.SIC_Name = ""
            Me.SIC_Id = 0 
            Me.SearchStyle = EkEnumeration.SearchItemStyle.searchText
            Me.SearchText = ""
            Me.SearchDateMin = Date.MinValue
            Me.SearchDateMax = Date.MinValue
            ' The number range defaults to Single.MinValue through Single.MaxValue, which spans
            ' every finite Single. Both date bounds start at Date.MinValue, and both string bounds
            ' start empty.
            Me.SearchNumberMin = Single.MinValue
            Me.SearchNumberMax = Single.MaxValue
            Me.SearchStringMin = ""
            Me.SearchStringMax = ""
            Me.SearchType_MinMax = EkEnumeration.SearchTypesMinMax.None
            Me.SearchType_Text = EkEnumeration.SearchTypes.None
            Me.SearchType_Compare = EkEnumeration.SearchTypesCompare.None

		End Sub

#End Region

#Region "Members And Methods"

        <XmlElement()> Public SIC_Name As String
        <XmlElement()> Public SIC_Id As Long
        <XmlElement()> Public SearchStyle As EkEnumeration.SearchItemStyle
        <XmlElement()> Public SearchText As String
        ''' <summary>
        ''' Date is the Visual Basic name for DateTime, so the type passed to XmlElement is the
        ''' field's own type.
        ''' </summary>
        <XmlElement(GetType(Date))> Public SearchDateMin As DateTime
        <XmlElement(GetType(Date))> Public SearchDateMax As DateTime
        <XmlElement()> Public SearchNumberMin As Single
        <XmlElement()> Public SearchNumberMax As Single
        <XmlElement()> Public SearchStringMin As String
        <XmlElement()> Public SearchStringMax As String
        <XmlElement()> Public SearchType_MinMax As EkEnumeration.SearchTypesMinMax
        <XmlElement()> Public SearchType_Text As EkEnumeration.SearchTypes
        <XmlElement()> Public SearchType_Compare As EkEnumeration.SearchTypesCompare 

#End Region

	End Class
End Namespace
