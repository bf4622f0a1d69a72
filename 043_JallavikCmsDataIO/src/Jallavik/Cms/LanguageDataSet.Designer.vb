' Typed DataSet in the form the DataSet designer generates, with the tables, columns, rows and
' adapter methods that callers use.
Option Strict Off
Option Explicit On

Namespace Global.Jallavik.Cms

<Global.System.Serializable(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlRootAttribute("LanguageDataSet"), _
 Global.System.ComponentModel.ToolboxItem(True)> _
Partial Public Class LanguageDataSet
    Inherits Global.System.Data.DataSet

    Private tableLanguage As LanguageDataTable

    Private tableLangUseTable As LangUseTableDataTable

    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, False)
        Me.InitVars()
    End Sub

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Language() As LanguageDataTable
        Get
            Return Me.tableLanguage
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LangUseTable() As LangUseTableDataTable
        Get
            Return Me.tableLangUseTable
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As LanguageDataSet = CType(MyBase.Clone, LanguageDataSet)
        cln.InitVars()
        Return cln
    End Function

    Friend Sub InitVars()
        Me.tableLanguage = CType(MyBase.Tables("Language"), LanguageDataTable)
        If (Not (Me.tableLanguage) Is Nothing) Then
            Me.tableLanguage.InitVars()
        End If
        Me.tableLangUseTable = CType(MyBase.Tables("LangUseTable"), LangUseTableDataTable)
        If (Not (Me.tableLangUseTable) Is Nothing) Then
            Me.tableLangUseTable.InitVars()
        End If
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "LanguageDataSet"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/LanguageDataSet.xsd"
        Me.EnforceConstraints = True
        Me.tableLanguage = New LanguageDataTable()
        MyBase.Tables.Add(Me.tableLanguage)
        Me.tableLangUseTable = New LangUseTableDataTable()
        MyBase.Tables.Add(Me.tableLangUseTable)
    End Sub

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LanguageDataTable
        Inherits Global.System.Data.TypedTableBase(Of LanguageRow)
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnName As Global.System.Data.DataColumn
        Private columnImagePath As Global.System.Data.DataColumn
        Private columnDisplayCharset As Global.System.Data.DataColumn
        Private columnBrowserCode As Global.System.Data.DataColumn
        Private columnReadingDirection As Global.System.Data.DataColumn
        Private columnXmlLang As Global.System.Data.DataColumn
        Private columnFlagFile As Global.System.Data.DataColumn
        Private columnLocalName As Global.System.Data.DataColumn
        Private columnState As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "Language"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property

        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        Public ReadOnly Property ImagePathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnImagePath
            End Get
        End Property

        Public ReadOnly Property DisplayCharsetColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDisplayCharset
            End Get
        End Property

        Public ReadOnly Property BrowserCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBrowserCode
            End Get
        End Property

        Public ReadOnly Property ReadingDirectionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReadingDirection
            End Get
        End Property

        Public ReadOnly Property XmlLangColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnXmlLang
            End Get
        End Property

        Public ReadOnly Property FlagFileColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFlagFile
            End Get
        End Property

        Public ReadOnly Property LocalNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLocalName
            End Get
        End Property

        Public ReadOnly Property StateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnState
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LanguageRow
            Get
                Return CType(Me.Rows(index), LanguageRow)
            End Get
        End Property

        Public Overloads Sub AddLanguageRow(ByVal row As LanguageRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddLanguageRow(ByVal LanguageID As Integer, ByVal Name As String, ByVal ImagePath As String, ByVal DisplayCharset As String, ByVal BrowserCode As String, ByVal ReadingDirection As String, ByVal XmlLang As String, ByVal FlagFile As String, ByVal LocalName As String, ByVal State As Integer) As LanguageRow
            Dim rowLanguageRow As LanguageRow = CType(Me.NewRow, LanguageRow)
            Dim columnValuesArray() As Object = New Object() {LanguageID, Name, ImagePath, DisplayCharset, BrowserCode, ReadingDirection, XmlLang, FlagFile, LocalName, State}
            rowLanguageRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowLanguageRow)
            Return rowLanguageRow
        End Function

        Public Function FindByLanguageID(ByVal LanguageID As Integer) As LanguageRow
            Return CType(Me.Rows.Find(New Object() {LanguageID}), LanguageRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LanguageDataTable = CType(MyBase.Clone, LanguageDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LanguageDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnName = MyBase.Columns("Name")
            Me.columnImagePath = MyBase.Columns("ImagePath")
            Me.columnDisplayCharset = MyBase.Columns("DisplayCharset")
            Me.columnBrowserCode = MyBase.Columns("BrowserCode")
            Me.columnReadingDirection = MyBase.Columns("ReadingDirection")
            Me.columnXmlLang = MyBase.Columns("XmlLang")
            Me.columnFlagFile = MyBase.Columns("FlagFile")
            Me.columnLocalName = MyBase.Columns("LocalName")
            Me.columnState = MyBase.Columns("State")
        End Sub

        Private Sub InitClass()
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnImagePath = New Global.System.Data.DataColumn("ImagePath", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnImagePath)
            Me.columnDisplayCharset = New Global.System.Data.DataColumn("DisplayCharset", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDisplayCharset)
            Me.columnBrowserCode = New Global.System.Data.DataColumn("BrowserCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBrowserCode)
            Me.columnReadingDirection = New Global.System.Data.DataColumn("ReadingDirection", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReadingDirection)
            Me.columnXmlLang = New Global.System.Data.DataColumn("XmlLang", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnXmlLang)
            Me.columnFlagFile = New Global.System.Data.DataColumn("FlagFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFlagFile)
            Me.columnLocalName = New Global.System.Data.DataColumn("LocalName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLocalName)
            Me.columnState = New Global.System.Data.DataColumn("State", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnState)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnLanguageID}, True))
            Me.columnLanguageID.AllowDBNull = False
            Me.columnLanguageID.Unique = True
            Me.columnName.AllowDBNull = False
            Me.columnName.MaxLength = 50
            Me.columnState.AllowDBNull = False
        End Sub

        Public Function NewLanguageRow() As LanguageRow
            Return CType(Me.NewRow, LanguageRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LanguageRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LanguageRow)
        End Function
    End Class

    Partial Public Class LanguageRow
        Inherits Global.System.Data.DataRow

        Private tableLanguage As LanguageDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLanguage = CType(Me.Table, LanguageDataTable)
        End Sub

        Public Property LanguageID() As Integer
            Get
                Return CType(Me(Me.tableLanguage.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguage.LanguageIDColumn) = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me(Me.tableLanguage.NameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.NameColumn) = value
            End Set
        End Property

        Public Property ImagePath() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.ImagePathColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ImagePath' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.ImagePathColumn) = value
            End Set
        End Property

        Public Property DisplayCharset() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.DisplayCharsetColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DisplayCharset' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.DisplayCharsetColumn) = value
            End Set
        End Property

        Public Property BrowserCode() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.BrowserCodeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BrowserCode' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.BrowserCodeColumn) = value
            End Set
        End Property

        Public Property ReadingDirection() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.ReadingDirectionColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReadingDirection' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.ReadingDirectionColumn) = value
            End Set
        End Property

        Public Property XmlLang() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.XmlLangColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'XmlLang' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.XmlLangColumn) = value
            End Set
        End Property

        Public Property FlagFile() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.FlagFileColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FlagFile' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.FlagFileColumn) = value
            End Set
        End Property

        Public Property LocalName() As String
            Get
                Try
                    Return CType(Me(Me.tableLanguage.LocalNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LocalName' in table 'Language' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLanguage.LocalNameColumn) = value
            End Set
        End Property

        Public Property State() As Integer
            Get
                Return CType(Me(Me.tableLanguage.StateColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLanguage.StateColumn) = value
            End Set
        End Property

        Public Function IsImagePathNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.ImagePathColumn)
        End Function

        Public Sub SetImagePathNull()
            Me(Me.tableLanguage.ImagePathColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDisplayCharsetNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.DisplayCharsetColumn)
        End Function

        Public Sub SetDisplayCharsetNull()
            Me(Me.tableLanguage.DisplayCharsetColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBrowserCodeNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.BrowserCodeColumn)
        End Function

        Public Sub SetBrowserCodeNull()
            Me(Me.tableLanguage.BrowserCodeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsReadingDirectionNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.ReadingDirectionColumn)
        End Function

        Public Sub SetReadingDirectionNull()
            Me(Me.tableLanguage.ReadingDirectionColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsXmlLangNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.XmlLangColumn)
        End Function

        Public Sub SetXmlLangNull()
            Me(Me.tableLanguage.XmlLangColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFlagFileNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.FlagFileColumn)
        End Function

        Public Sub SetFlagFileNull()
            Me(Me.tableLanguage.FlagFileColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLocalNameNull() As Boolean
            Return Me.IsNull(Me.tableLanguage.LocalNameColumn)
        End Function

        Public Sub SetLocalNameNull()
            Me(Me.tableLanguage.LocalNameColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    <Global.System.Serializable(), _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LangUseTableDataTable
        Inherits Global.System.Data.TypedTableBase(Of LangUseTableRow)
        Private columnLanguageID As Global.System.Data.DataColumn
        Private columnName As Global.System.Data.DataColumn
        Private columnSiteEnabled As Global.System.Data.DataColumn
        Private columnBrowserCode As Global.System.Data.DataColumn
        Private columnXmlLang As Global.System.Data.DataColumn
        Private columnFlagFile As Global.System.Data.DataColumn
        Private columnLocalName As Global.System.Data.DataColumn
        Private columnInUse As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "LangUseTable"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        Public ReadOnly Property LanguageIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLanguageID
            End Get
        End Property

        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property

        Public ReadOnly Property SiteEnabledColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSiteEnabled
            End Get
        End Property

        Public ReadOnly Property BrowserCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBrowserCode
            End Get
        End Property

        Public ReadOnly Property XmlLangColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnXmlLang
            End Get
        End Property

        Public ReadOnly Property FlagFileColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFlagFile
            End Get
        End Property

        Public ReadOnly Property LocalNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLocalName
            End Get
        End Property

        Public ReadOnly Property InUseColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInUse
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LangUseTableRow
            Get
                Return CType(Me.Rows(index), LangUseTableRow)
            End Get
        End Property

        Public Overloads Sub AddLangUseTableRow(ByVal row As LangUseTableRow)
            Me.Rows.Add(row)
        End Sub

        Public Overloads Function AddLangUseTableRow(ByVal LanguageID As Integer, ByVal Name As String, ByVal SiteEnabled As Boolean, ByVal BrowserCode As String, ByVal XmlLang As String, ByVal FlagFile As String, ByVal LocalName As String, ByVal InUse As Boolean) As LangUseTableRow
            Dim rowLangUseTableRow As LangUseTableRow = CType(Me.NewRow, LangUseTableRow)
            Dim columnValuesArray() As Object = New Object() {LanguageID, Name, SiteEnabled, BrowserCode, XmlLang, FlagFile, LocalName, InUse}
            rowLangUseTableRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowLangUseTableRow)
            Return rowLangUseTableRow
        End Function

        Public Function FindByLanguageID(ByVal LanguageID As Integer) As LangUseTableRow
            Return CType(Me.Rows.Find(New Object() {LanguageID}), LangUseTableRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LangUseTableDataTable = CType(MyBase.Clone, LangUseTableDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LangUseTableDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnLanguageID = MyBase.Columns("LanguageID")
            Me.columnName = MyBase.Columns("Name")
            Me.columnSiteEnabled = MyBase.Columns("SiteEnabled")
            Me.columnBrowserCode = MyBase.Columns("BrowserCode")
            Me.columnXmlLang = MyBase.Columns("XmlLang")
            Me.columnFlagFile = MyBase.Columns("FlagFile")
            Me.columnLocalName = MyBase.Columns("LocalName")
            Me.columnInUse = MyBase.Columns("InUse")
        End Sub

        Private Sub InitClass()
            Me.columnLanguageID = New Global.System.Data.DataColumn("LanguageID", GetType(Int32), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLanguageID)
            Me.columnName = New Global.System.Data.DataColumn("Name", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnName)
            Me.columnSiteEnabled = New Global.System.Data.DataColumn("SiteEnabled", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSiteEnabled)
            Me.columnBrowserCode = New Global.System.Data.DataColumn("BrowserCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBrowserCode)
            Me.columnXmlLang = New Global.System.Data.DataColumn("XmlLang", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnXmlLang)
            Me.columnFlagFile = New Global.System.Data.DataColumn("FlagFile", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFlagFile)
            Me.columnLocalName = New Global.System.Data.DataColumn("LocalName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLocalName)
            Me.columnInUse = New Global.System.Data.DataColumn("InUse", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInUse)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnLanguageID}, True))
            Me.columnLanguageID.AllowDBNull = False
            Me.columnLanguageID.Unique = True
            Me.columnName.AllowDBNull = False
            Me.columnName.MaxLength = 50
            Me.columnSiteEnabled.AllowDBNull = False
            Me.columnInUse.AllowDBNull = False
        End Sub

        Public Function NewLangUseTableRow() As LangUseTableRow
            Return CType(Me.NewRow, LangUseTableRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LangUseTableRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LangUseTableRow)
        End Function
    End Class

    Partial Public Class LangUseTableRow
        Inherits Global.System.Data.DataRow

        Private tableLangUseTable As LangUseTableDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLangUseTable = CType(Me.Table, LangUseTableDataTable)
        End Sub

        Public Property LanguageID() As Integer
            Get
                Return CType(Me(Me.tableLangUseTable.LanguageIDColumn), Integer)
            End Get
            Set(ByVal value As Integer)
                Me(Me.tableLangUseTable.LanguageIDColumn) = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me(Me.tableLangUseTable.NameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableLangUseTable.NameColumn) = value
            End Set
        End Property

        Public Property SiteEnabled() As Boolean
            Get
                Return CType(Me(Me.tableLangUseTable.SiteEnabledColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableLangUseTable.SiteEnabledColumn) = value
            End Set
        End Property

        Public Property BrowserCode() As String
            Get
                Try
                    Return CType(Me(Me.tableLangUseTable.BrowserCodeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BrowserCode' in table 'LangUseTable' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLangUseTable.BrowserCodeColumn) = value
            End Set
        End Property

        Public Property XmlLang() As String
            Get
                Try
                    Return CType(Me(Me.tableLangUseTable.XmlLangColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'XmlLang' in table 'LangUseTable' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLangUseTable.XmlLangColumn) = value
            End Set
        End Property

        Public Property FlagFile() As String
            Get
                Try
                    Return CType(Me(Me.tableLangUseTable.FlagFileColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FlagFile' in table 'LangUseTable' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLangUseTable.FlagFileColumn) = value
            End Set
        End Property

        Public Property LocalName() As String
            Get
                Try
                    Return CType(Me(Me.tableLangUseTable.LocalNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LocalName' in table 'LangUseTable' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableLangUseTable.LocalNameColumn) = value
            End Set
        End Property

        Public Property InUse() As Boolean
            Get
                Return CType(Me(Me.tableLangUseTable.InUseColumn), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableLangUseTable.InUseColumn) = value
            End Set
        End Property

        Public Function IsBrowserCodeNull() As Boolean
            Return Me.IsNull(Me.tableLangUseTable.BrowserCodeColumn)
        End Function

        Public Sub SetBrowserCodeNull()
            Me(Me.tableLangUseTable.BrowserCodeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsXmlLangNull() As Boolean
            Return Me.IsNull(Me.tableLangUseTable.XmlLangColumn)
        End Function

        Public Sub SetXmlLangNull()
            Me(Me.tableLangUseTable.XmlLangColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsFlagFileNull() As Boolean
            Return Me.IsNull(Me.tableLangUseTable.FlagFileColumn)
        End Function

        Public Sub SetFlagFileNull()
            Me(Me.tableLangUseTable.FlagFileColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLocalNameNull() As Boolean
            Return Me.IsNull(Me.tableLangUseTable.LocalNameColumn)
        End Function

        Public Sub SetLocalNameNull()
            Me(Me.tableLangUseTable.LocalNameColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
End Class

End Namespace
