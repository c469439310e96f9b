<Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.ComponentModel.ToolboxItem(True), _
 System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"), _
 System.Xml.Serialization.XmlRootAttribute("xsd_domotique"), _
 System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
Public Class xsd_domotique
    Inherits DataSet

    Private tabletbl_room As tbl_roomDataTable

    Private tabletbl_component As tbl_componentDataTable

    Private tabletbl_scenario As tbl_scenarioDataTable

    Private tabletbl_scenario_action As tbl_scenario_actionDataTable

    Private tabletbl_component_data As tbl_component_dataDataTable

    Private tabletbl_event As tbl_eventDataTable

    Private _schemaSerializationMode As SchemaSerializationMode = SchemaSerializationMode.IncludeSchema

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New()
        Me.BeginInit()
        Me.InitClass()
        Dim schemaChangedHandler As System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, False)
        If (Me.IsBinarySerialized(info, context) = True) Then
            Me.InitVars(False)
            Dim schemaChangedHandler1 As System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)), String)
        If (Me.DetermineSchemaSerializationMode(info, context) = SchemaSerializationMode.IncludeSchema) Then
            Dim ds As DataSet = New DataSet()
            ds.ReadXmlSchema(New System.Xml.XmlTextReader(New System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("tbl_room")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_roomDataTable(ds.Tables("tbl_room")))
            End If
            If (Not (ds.Tables("tbl_component")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_componentDataTable(ds.Tables("tbl_component")))
            End If
            If (Not (ds.Tables("tbl_scenario")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_scenarioDataTable(ds.Tables("tbl_scenario")))
            End If
            If (Not (ds.Tables("tbl_scenario_action")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_scenario_actionDataTable(ds.Tables("tbl_scenario_action")))
            End If
            If (Not (ds.Tables("tbl_component_data")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_component_dataDataTable(ds.Tables("tbl_component_data")))
            End If
            If (Not (ds.Tables("tbl_event")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_eventDataTable(ds.Tables("tbl_event")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
            Me.InitVars()
        Else
            Me.ReadXmlSchema(New System.Xml.XmlTextReader(New System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_room() As tbl_roomDataTable
        Get
            Return Me.tabletbl_room
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_component() As tbl_componentDataTable
        Get
            Return Me.tabletbl_component
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_scenario() As tbl_scenarioDataTable
        Get
            Return Me.tabletbl_scenario
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_scenario_action() As tbl_scenario_actionDataTable
        Get
            Return Me.tabletbl_scenario_action
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_component_data() As tbl_component_dataDataTable
        Get
            Return Me.tabletbl_component_data
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.Browsable(False), _
     System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property tbl_event() As tbl_eventDataTable
        Get
            Return Me.tabletbl_event
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.BrowsableAttribute(True), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property SchemaSerializationMode() As System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set(ByVal value As System.Data.SchemaSerializationMode)
            Me._schemaSerializationMode = value
        End Set
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Tables() As System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Relations() As System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit()
        Me.InitClass()
        Me.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Overrides Function Clone() As System.Data.DataSet
        Dim cln As xsd_domotique = CType(MyBase.Clone, xsd_domotique)
        cln.InitVars()
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = SchemaSerializationMode.IncludeSchema) Then
            Me.Reset()
            Dim ds As DataSet = New DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("tbl_room")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_roomDataTable(ds.Tables("tbl_room")))
            End If
            If (Not (ds.Tables("tbl_component")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_componentDataTable(ds.Tables("tbl_component")))
            End If
            If (Not (ds.Tables("tbl_scenario")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_scenarioDataTable(ds.Tables("tbl_scenario")))
            End If
            If (Not (ds.Tables("tbl_scenario_action")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_scenario_actionDataTable(ds.Tables("tbl_scenario_action")))
            End If
            If (Not (ds.Tables("tbl_component_data")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_component_dataDataTable(ds.Tables("tbl_component_data")))
            End If
            If (Not (ds.Tables("tbl_event")) Is Nothing) Then
                MyBase.Tables.Add(New tbl_eventDataTable(ds.Tables("tbl_event")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
            Me.InitVars()
        Else
            Me.ReadXml(reader)
            Me.InitVars()
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
        Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream()
        Me.WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return System.Xml.Schema.XmlSchema.Read(New System.Xml.XmlTextReader(stream), Nothing)
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Overloads Sub InitVars()
        Me.InitVars(True)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tabletbl_room = CType(MyBase.Tables("tbl_room"), tbl_roomDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_room) Is Nothing) Then
                Me.tabletbl_room.InitVars()
            End If
        End If
        Me.tabletbl_component = CType(MyBase.Tables("tbl_component"), tbl_componentDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_component) Is Nothing) Then
                Me.tabletbl_component.InitVars()
            End If
        End If
        Me.tabletbl_scenario = CType(MyBase.Tables("tbl_scenario"), tbl_scenarioDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_scenario) Is Nothing) Then
                Me.tabletbl_scenario.InitVars()
            End If
        End If
        Me.tabletbl_scenario_action = CType(MyBase.Tables("tbl_scenario_action"), tbl_scenario_actionDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_scenario_action) Is Nothing) Then
                Me.tabletbl_scenario_action.InitVars()
            End If
        End If
        Me.tabletbl_component_data = CType(MyBase.Tables("tbl_component_data"), tbl_component_dataDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_component_data) Is Nothing) Then
                Me.tabletbl_component_data.InitVars()
            End If
        End If
        Me.tabletbl_event = CType(MyBase.Tables("tbl_event"), tbl_eventDataTable)
        If (initTable = True) Then
            If (Not (Me.tabletbl_event) Is Nothing) Then
                Me.tabletbl_event.InitVars()
            End If
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitClass()
        Me.DataSetName = "xsd_domotique"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/ds_rooms.xsd"
        Me.Locale = New System.Globalization.CultureInfo("")
        Me.EnforceConstraints = True
        Me.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        Me.tabletbl_room = New tbl_roomDataTable()
        MyBase.Tables.Add(Me.tabletbl_room)
        Me.tabletbl_component = New tbl_componentDataTable()
        MyBase.Tables.Add(Me.tabletbl_component)
        Me.tabletbl_scenario = New tbl_scenarioDataTable()
        MyBase.Tables.Add(Me.tabletbl_scenario)
        Me.tabletbl_scenario_action = New tbl_scenario_actionDataTable()
        MyBase.Tables.Add(Me.tabletbl_scenario_action)
        Me.tabletbl_component_data = New tbl_component_dataDataTable()
        MyBase.Tables.Add(Me.tabletbl_component_data)
        Me.tabletbl_event = New tbl_eventDataTable()
        MyBase.Tables.Add(Me.tabletbl_event)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_room() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_component() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_scenario() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_scenario_action() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_component_data() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function ShouldSerializetbl_event() As Boolean
        Return False
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars()
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
        Dim ds As xsd_domotique = New xsd_domotique()
        Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
        xs.Add(ds.GetSchemaSerializable)
        Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
        any1.Namespace = ds.Namespace
        sequence.Items.Add(any1)
        type.Particle = sequence
        Return type
    End Function

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_roomRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_roomRowChangeEvent)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_componentRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_componentRowChangeEvent)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_scenarioRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_scenarioRowChangeEvent)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_scenario_actionRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_scenario_actionRowChangeEvent)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_component_dataRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_component_dataRowChangeEvent)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Delegate Sub tbl_eventRowChangeEventHandler(ByVal sender As Object, ByVal e As tbl_eventRowChangeEvent)

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_roomDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columnroom_name As DataColumn

        Private columnroom_id As DataColumn

        Private columnroom_type As DataColumn

        Private columnroom_code As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_room"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property room_nameColumn() As DataColumn
            Get
                Return Me.columnroom_name
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property room_idColumn() As DataColumn
            Get
                Return Me.columnroom_id
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property room_typeColumn() As DataColumn
            Get
                Return Me.columnroom_type
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property room_codeColumn() As DataColumn
            Get
                Return Me.columnroom_code
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_roomRow
            Get
                Return CType(Me.Rows(index), tbl_roomRow)
            End Get
        End Property

        Public Event tbl_roomRowChanging As tbl_roomRowChangeEventHandler

        Public Event tbl_roomRowChanged As tbl_roomRowChangeEventHandler

        Public Event tbl_roomRowDeleting As tbl_roomRowChangeEventHandler

        Public Event tbl_roomRowDeleted As tbl_roomRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_roomRow(ByVal row As tbl_roomRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_roomRow(ByVal room_name As String, ByVal room_type As String, ByVal room_code As String) As tbl_roomRow
            Dim rowtbl_roomRow As tbl_roomRow = CType(Me.NewRow, tbl_roomRow)
            rowtbl_roomRow.ItemArray = New Object() {room_name, Nothing, room_type, room_code}
            Me.Rows.Add(rowtbl_roomRow)
            Return rowtbl_roomRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_roomDataTable = CType(MyBase.Clone, tbl_roomDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_roomDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columnroom_name = MyBase.Columns("room_name")
            Me.columnroom_id = MyBase.Columns("room_id")
            Me.columnroom_type = MyBase.Columns("room_type")
            Me.columnroom_code = MyBase.Columns("room_code")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columnroom_name = New DataColumn("room_name", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnroom_name)
            Me.columnroom_id = New DataColumn("room_id", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnroom_id)
            Me.columnroom_type = New DataColumn("room_type", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnroom_type)
            Me.columnroom_code = New DataColumn("room_code", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnroom_code)
            Me.columnroom_name.AllowDBNull = False
            Me.columnroom_id.AutoIncrement = True
            Me.columnroom_id.AutoIncrementSeed = 1
            Me.columnroom_id.AllowDBNull = False
            Me.columnroom_type.AllowDBNull = False
            Me.columnroom_code.AllowDBNull = False
            Me.columnroom_code.DefaultValue = """A"""
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_roomRow() As tbl_roomRow
            Return CType(Me.NewRow, tbl_roomRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_roomRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_roomRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_roomRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_roomRowChanged(Me, New tbl_roomRowChangeEvent(CType(e.Row, tbl_roomRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_roomRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_roomRowChanging(Me, New tbl_roomRowChangeEvent(CType(e.Row, tbl_roomRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_roomRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_roomRowDeleted(Me, New tbl_roomRowChangeEvent(CType(e.Row, tbl_roomRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_roomRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_roomRowDeleting(Me, New tbl_roomRowChangeEvent(CType(e.Row, tbl_roomRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_roomRow(ByVal row As tbl_roomRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_roomDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_componentDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columncomp_num As DataColumn

        Private columncomp_name As DataColumn

        Private columncomp_type As DataColumn

        Private columncomp_room_id As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_component"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property comp_numColumn() As DataColumn
            Get
                Return Me.columncomp_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property comp_nameColumn() As DataColumn
            Get
                Return Me.columncomp_name
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property comp_typeColumn() As DataColumn
            Get
                Return Me.columncomp_type
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property comp_room_idColumn() As DataColumn
            Get
                Return Me.columncomp_room_id
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_componentRow
            Get
                Return CType(Me.Rows(index), tbl_componentRow)
            End Get
        End Property

        Public Event tbl_componentRowChanging As tbl_componentRowChangeEventHandler

        Public Event tbl_componentRowChanged As tbl_componentRowChangeEventHandler

        Public Event tbl_componentRowDeleting As tbl_componentRowChangeEventHandler

        Public Event tbl_componentRowDeleted As tbl_componentRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_componentRow(ByVal row As tbl_componentRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_componentRow(ByVal comp_name As String, ByVal comp_type As String, ByVal comp_room_id As Long) As tbl_componentRow
            Dim rowtbl_componentRow As tbl_componentRow = CType(Me.NewRow, tbl_componentRow)
            rowtbl_componentRow.ItemArray = New Object() {Nothing, comp_name, comp_type, comp_room_id}
            Me.Rows.Add(rowtbl_componentRow)
            Return rowtbl_componentRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_componentDataTable = CType(MyBase.Clone, tbl_componentDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_componentDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columncomp_num = MyBase.Columns("comp_num")
            Me.columncomp_name = MyBase.Columns("comp_name")
            Me.columncomp_type = MyBase.Columns("comp_type")
            Me.columncomp_room_id = MyBase.Columns("comp_room_id")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columncomp_num = New DataColumn("comp_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomp_num)
            Me.columncomp_name = New DataColumn("comp_name", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomp_name)
            Me.columncomp_type = New DataColumn("comp_type", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomp_type)
            Me.columncomp_room_id = New DataColumn("comp_room_id", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncomp_room_id)
            Me.columncomp_num.AutoIncrement = True
            Me.columncomp_num.AutoIncrementSeed = 1
            Me.columncomp_num.AllowDBNull = False
            Me.columncomp_name.AllowDBNull = False
            Me.columncomp_type.AllowDBNull = False
            Me.columncomp_room_id.AllowDBNull = False
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_componentRow() As tbl_componentRow
            Return CType(Me.NewRow, tbl_componentRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_componentRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_componentRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_componentRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_componentRowChanged(Me, New tbl_componentRowChangeEvent(CType(e.Row, tbl_componentRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_componentRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_componentRowChanging(Me, New tbl_componentRowChangeEvent(CType(e.Row, tbl_componentRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_componentRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_componentRowDeleted(Me, New tbl_componentRowChangeEvent(CType(e.Row, tbl_componentRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_componentRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_componentRowDeleting(Me, New tbl_componentRowChangeEvent(CType(e.Row, tbl_componentRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_componentRow(ByVal row As tbl_componentRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_componentDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenarioDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columnsc_num As DataColumn

        Private columnsc_name As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_scenario"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sc_numColumn() As DataColumn
            Get
                Return Me.columnsc_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sc_nameColumn() As DataColumn
            Get
                Return Me.columnsc_name
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_scenarioRow
            Get
                Return CType(Me.Rows(index), tbl_scenarioRow)
            End Get
        End Property

        Public Event tbl_scenarioRowChanging As tbl_scenarioRowChangeEventHandler

        Public Event tbl_scenarioRowChanged As tbl_scenarioRowChangeEventHandler

        Public Event tbl_scenarioRowDeleting As tbl_scenarioRowChangeEventHandler

        Public Event tbl_scenarioRowDeleted As tbl_scenarioRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_scenarioRow(ByVal row As tbl_scenarioRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_scenarioRow(ByVal sc_name As String) As tbl_scenarioRow
            Dim rowtbl_scenarioRow As tbl_scenarioRow = CType(Me.NewRow, tbl_scenarioRow)
            rowtbl_scenarioRow.ItemArray = New Object() {Nothing, sc_name}
            Me.Rows.Add(rowtbl_scenarioRow)
            Return rowtbl_scenarioRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_scenarioDataTable = CType(MyBase.Clone, tbl_scenarioDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_scenarioDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columnsc_num = MyBase.Columns("sc_num")
            Me.columnsc_name = MyBase.Columns("sc_name")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columnsc_num = New DataColumn("sc_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsc_num)
            Me.columnsc_name = New DataColumn("sc_name", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsc_name)
            Me.columnsc_num.AutoIncrement = True
            Me.columnsc_num.AutoIncrementSeed = 1
            Me.columnsc_num.AllowDBNull = False
            Me.columnsc_name.AllowDBNull = False
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_scenarioRow() As tbl_scenarioRow
            Return CType(Me.NewRow, tbl_scenarioRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_scenarioRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_scenarioRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_scenarioRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_scenarioRowChanged(Me, New tbl_scenarioRowChangeEvent(CType(e.Row, tbl_scenarioRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_scenarioRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_scenarioRowChanging(Me, New tbl_scenarioRowChangeEvent(CType(e.Row, tbl_scenarioRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_scenarioRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_scenarioRowDeleted(Me, New tbl_scenarioRowChangeEvent(CType(e.Row, tbl_scenarioRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_scenarioRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_scenarioRowDeleting(Me, New tbl_scenarioRowChangeEvent(CType(e.Row, tbl_scenarioRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_scenarioRow(ByVal row As tbl_scenarioRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_scenarioDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenario_actionDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columnsca_sc_num As DataColumn

        Private columnsca_comp_num As DataColumn

        Private columnsca_level As DataColumn

        Private columnsca_num As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_scenario_action"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sca_sc_numColumn() As DataColumn
            Get
                Return Me.columnsca_sc_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sca_comp_numColumn() As DataColumn
            Get
                Return Me.columnsca_comp_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sca_levelColumn() As DataColumn
            Get
                Return Me.columnsca_level
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property sca_numColumn() As DataColumn
            Get
                Return Me.columnsca_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_scenario_actionRow
            Get
                Return CType(Me.Rows(index), tbl_scenario_actionRow)
            End Get
        End Property

        Public Event tbl_scenario_actionRowChanging As tbl_scenario_actionRowChangeEventHandler

        Public Event tbl_scenario_actionRowChanged As tbl_scenario_actionRowChangeEventHandler

        Public Event tbl_scenario_actionRowDeleting As tbl_scenario_actionRowChangeEventHandler

        Public Event tbl_scenario_actionRowDeleted As tbl_scenario_actionRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_scenario_actionRow(ByVal row As tbl_scenario_actionRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_scenario_actionRow(ByVal sca_sc_num As Long, ByVal sca_comp_num As Long, ByVal sca_level As Long) As tbl_scenario_actionRow
            Dim rowtbl_scenario_actionRow As tbl_scenario_actionRow = CType(Me.NewRow, tbl_scenario_actionRow)
            rowtbl_scenario_actionRow.ItemArray = New Object() {sca_sc_num, sca_comp_num, sca_level, Nothing}
            Me.Rows.Add(rowtbl_scenario_actionRow)
            Return rowtbl_scenario_actionRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_scenario_actionDataTable = CType(MyBase.Clone, tbl_scenario_actionDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_scenario_actionDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columnsca_sc_num = MyBase.Columns("sca_sc_num")
            Me.columnsca_comp_num = MyBase.Columns("sca_comp_num")
            Me.columnsca_level = MyBase.Columns("sca_level")
            Me.columnsca_num = MyBase.Columns("sca_num")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columnsca_sc_num = New DataColumn("sca_sc_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsca_sc_num)
            Me.columnsca_comp_num = New DataColumn("sca_comp_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsca_comp_num)
            Me.columnsca_level = New DataColumn("sca_level", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsca_level)
            Me.columnsca_num = New DataColumn("sca_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnsca_num)
            Me.columnsca_sc_num.AllowDBNull = False
            Me.columnsca_comp_num.AllowDBNull = False
            Me.columnsca_level.AllowDBNull = False
            Me.columnsca_num.AutoIncrement = True
            Me.columnsca_num.AutoIncrementSeed = 1
            Me.columnsca_num.AllowDBNull = False
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_scenario_actionRow() As tbl_scenario_actionRow
            Return CType(Me.NewRow, tbl_scenario_actionRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_scenario_actionRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_scenario_actionRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_scenario_actionRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_scenario_actionRowChanged(Me, New tbl_scenario_actionRowChangeEvent(CType(e.Row, tbl_scenario_actionRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_scenario_actionRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_scenario_actionRowChanging(Me, New tbl_scenario_actionRowChangeEvent(CType(e.Row, tbl_scenario_actionRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_scenario_actionRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_scenario_actionRowDeleted(Me, New tbl_scenario_actionRowChangeEvent(CType(e.Row, tbl_scenario_actionRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_scenario_actionRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_scenario_actionRowDeleting(Me, New tbl_scenario_actionRowChangeEvent(CType(e.Row, tbl_scenario_actionRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_scenario_actionRow(ByVal row As tbl_scenario_actionRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_scenario_actionDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_component_dataDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columncd_num As DataColumn

        Private columncd_name As DataColumn

        Private columncd_value As DataColumn

        Private columncd_comp_num As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_component_data"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property cd_numColumn() As DataColumn
            Get
                Return Me.columncd_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property cd_nameColumn() As DataColumn
            Get
                Return Me.columncd_name
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property cd_valueColumn() As DataColumn
            Get
                Return Me.columncd_value
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property cd_comp_numColumn() As DataColumn
            Get
                Return Me.columncd_comp_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_component_dataRow
            Get
                Return CType(Me.Rows(index), tbl_component_dataRow)
            End Get
        End Property

        Public Event tbl_component_dataRowChanging As tbl_component_dataRowChangeEventHandler

        Public Event tbl_component_dataRowChanged As tbl_component_dataRowChangeEventHandler

        Public Event tbl_component_dataRowDeleting As tbl_component_dataRowChangeEventHandler

        Public Event tbl_component_dataRowDeleted As tbl_component_dataRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_component_dataRow(ByVal row As tbl_component_dataRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_component_dataRow(ByVal cd_name As String, ByVal cd_value As String, ByVal cd_comp_num As Long) As tbl_component_dataRow
            Dim rowtbl_component_dataRow As tbl_component_dataRow = CType(Me.NewRow, tbl_component_dataRow)
            rowtbl_component_dataRow.ItemArray = New Object() {Nothing, cd_name, cd_value, cd_comp_num}
            Me.Rows.Add(rowtbl_component_dataRow)
            Return rowtbl_component_dataRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_component_dataDataTable = CType(MyBase.Clone, tbl_component_dataDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_component_dataDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columncd_num = MyBase.Columns("cd_num")
            Me.columncd_name = MyBase.Columns("cd_name")
            Me.columncd_value = MyBase.Columns("cd_value")
            Me.columncd_comp_num = MyBase.Columns("cd_comp_num")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columncd_num = New DataColumn("cd_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncd_num)
            Me.columncd_name = New DataColumn("cd_name", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncd_name)
            Me.columncd_value = New DataColumn("cd_value", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncd_value)
            Me.columncd_comp_num = New DataColumn("cd_comp_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columncd_comp_num)
            Me.columncd_num.AutoIncrement = True
            Me.columncd_num.AutoIncrementSeed = 1
            Me.columncd_num.AllowDBNull = False
            Me.columncd_name.AllowDBNull = False
            Me.columncd_value.AllowDBNull = False
            Me.columncd_comp_num.AllowDBNull = False
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_component_dataRow() As tbl_component_dataRow
            Return CType(Me.NewRow, tbl_component_dataRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_component_dataRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_component_dataRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_component_dataRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_component_dataRowChanged(Me, New tbl_component_dataRowChangeEvent(CType(e.Row, tbl_component_dataRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_component_dataRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_component_dataRowChanging(Me, New tbl_component_dataRowChangeEvent(CType(e.Row, tbl_component_dataRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_component_dataRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_component_dataRowDeleted(Me, New tbl_component_dataRowChangeEvent(CType(e.Row, tbl_component_dataRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_component_dataRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_component_dataRowDeleting(Me, New tbl_component_dataRowChangeEvent(CType(e.Row, tbl_component_dataRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_component_dataRow(ByVal row As tbl_component_dataRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_component_dataDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_eventDataTable
        Inherits DataTable
        Implements System.Collections.IEnumerable

        Private columnev_num As DataColumn

        Private columnev_code As DataColumn

        Private columnev_sc_num As DataColumn

        Private columnev_name As DataColumn

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "tbl_event"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As DataTable)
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

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property ev_numColumn() As DataColumn
            Get
                Return Me.columnev_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property ev_codeColumn() As DataColumn
            Get
                Return Me.columnev_code
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property ev_sc_numColumn() As DataColumn
            Get
                Return Me.columnev_sc_num
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property ev_nameColumn() As DataColumn
            Get
                Return Me.columnev_name
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As tbl_eventRow
            Get
                Return CType(Me.Rows(index), tbl_eventRow)
            End Get
        End Property

        Public Event tbl_eventRowChanging As tbl_eventRowChangeEventHandler

        Public Event tbl_eventRowChanged As tbl_eventRowChangeEventHandler

        Public Event tbl_eventRowDeleting As tbl_eventRowChangeEventHandler

        Public Event tbl_eventRowDeleted As tbl_eventRowChangeEventHandler

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub Addtbl_eventRow(ByVal row As tbl_eventRow)
            Me.Rows.Add(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function Addtbl_eventRow(ByVal ev_code As String, ByVal ev_sc_num As Long, ByVal ev_name As String) As tbl_eventRow
            Dim rowtbl_eventRow As tbl_eventRow = CType(Me.NewRow, tbl_eventRow)
            rowtbl_eventRow.ItemArray = New Object() {Nothing, ev_code, ev_sc_num, ev_name}
            Me.Rows.Add(rowtbl_eventRow)
            Return rowtbl_eventRow
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As DataTable
            Dim cln As tbl_eventDataTable = CType(MyBase.Clone, tbl_eventDataTable)
            cln.InitVars()
            Return cln
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As DataTable
            Return New tbl_eventDataTable()
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columnev_num = MyBase.Columns("ev_num")
            Me.columnev_code = MyBase.Columns("ev_code")
            Me.columnev_sc_num = MyBase.Columns("ev_sc_num")
            Me.columnev_name = MyBase.Columns("ev_name")
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columnev_num = New DataColumn("ev_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnev_num)
            Me.columnev_code = New DataColumn("ev_code", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnev_code)
            Me.columnev_sc_num = New DataColumn("ev_sc_num", GetType(Long), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnev_sc_num)
            Me.columnev_name = New DataColumn("ev_name", GetType(String), Nothing, System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnev_name)
            Me.columnev_num.AutoIncrement = True
            Me.columnev_num.AutoIncrementSeed = 1
            Me.columnev_num.AllowDBNull = False
            Me.columnev_code.AllowDBNull = False
            Me.columnev_sc_num.AllowDBNull = False
            Me.columnev_name.AllowDBNull = False
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function Newtbl_eventRow() As tbl_eventRow
            Return CType(Me.NewRow, tbl_eventRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_eventRow(builder)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As System.Type
            Return GetType(tbl_eventRow)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.tbl_eventRowChangedEvent) Is Nothing) Then
                RaiseEvent tbl_eventRowChanged(Me, New tbl_eventRowChangeEvent(CType(e.Row, tbl_eventRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.tbl_eventRowChangingEvent) Is Nothing) Then
                RaiseEvent tbl_eventRowChanging(Me, New tbl_eventRowChangeEvent(CType(e.Row, tbl_eventRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.tbl_eventRowDeletedEvent) Is Nothing) Then
                RaiseEvent tbl_eventRowDeleted(Me, New tbl_eventRowChangeEvent(CType(e.Row, tbl_eventRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.tbl_eventRowDeletingEvent) Is Nothing) Then
                RaiseEvent tbl_eventRowDeleting(Me, New tbl_eventRowChangeEvent(CType(e.Row, tbl_eventRow), e.Action))
            End If
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub Removetbl_eventRow(ByVal row As tbl_eventRow)
            Me.Rows.Remove(row)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As System.Xml.Schema.XmlSchemaSet) As System.Xml.Schema.XmlSchemaComplexType
            Dim type As System.Xml.Schema.XmlSchemaComplexType = New System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As System.Xml.Schema.XmlSchemaSequence = New System.Xml.Schema.XmlSchemaSequence()
            Dim ds As xsd_domotique = New xsd_domotique()
            xs.Add(ds.GetSchemaSerializable)
            Dim any1 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As System.Xml.Schema.XmlSchemaAny = New System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As System.Xml.Schema.XmlSchemaAttribute = New System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "tbl_eventDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Return type
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_roomRow
        Inherits DataRow

        Private tabletbl_room As tbl_roomDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_room = CType(Me.Table, tbl_roomDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property room_name() As String
            Get
                Return CType(Me(Me.tabletbl_room.room_nameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_room.room_nameColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property room_id() As Long
            Get
                Return CType(Me(Me.tabletbl_room.room_idColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_room.room_idColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property room_type() As String
            Get
                Return CType(Me(Me.tabletbl_room.room_typeColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_room.room_typeColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property room_code() As String
            Get
                Return CType(Me(Me.tabletbl_room.room_codeColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_room.room_codeColumn) = value
            End Set
        End Property

    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_componentRow
        Inherits DataRow

        Private tabletbl_component As tbl_componentDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_component = CType(Me.Table, tbl_componentDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property comp_num() As Long
            Get
                Return CType(Me(Me.tabletbl_component.comp_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_component.comp_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property comp_name() As String
            Get
                Return CType(Me(Me.tabletbl_component.comp_nameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_component.comp_nameColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property comp_type() As String
            Get
                Return CType(Me(Me.tabletbl_component.comp_typeColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_component.comp_typeColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property comp_room_id() As Long
            Get
                Return CType(Me(Me.tabletbl_component.comp_room_idColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_component.comp_room_idColumn) = Value
            End Set
        End Property

    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenarioRow
        Inherits DataRow

        Private tabletbl_scenario As tbl_scenarioDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_scenario = CType(Me.Table, tbl_scenarioDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sc_num() As Long
            Get
                Return CType(Me(Me.tabletbl_scenario.sc_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_scenario.sc_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sc_name() As String
            Get
                Return CType(Me(Me.tabletbl_scenario.sc_nameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_scenario.sc_nameColumn) = value
            End Set
        End Property

    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenario_actionRow
        Inherits DataRow

        Private tabletbl_scenario_action As tbl_scenario_actionDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_scenario_action = CType(Me.Table, tbl_scenario_actionDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sca_sc_num() As Long
            Get
                Return CType(Me(Me.tabletbl_scenario_action.sca_sc_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_scenario_action.sca_sc_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sca_comp_num() As Long
            Get
                Return CType(Me(Me.tabletbl_scenario_action.sca_comp_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_scenario_action.sca_comp_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sca_level() As Long
            Get
                Return CType(Me(Me.tabletbl_scenario_action.sca_levelColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_scenario_action.sca_levelColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property sca_num() As Long
            Get
                Return CType(Me(Me.tabletbl_scenario_action.sca_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_scenario_action.sca_numColumn) = Value
            End Set
        End Property

    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_component_dataRow
        Inherits DataRow

        Private tabletbl_component_data As tbl_component_dataDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_component_data = CType(Me.Table, tbl_component_dataDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property cd_num() As Long
            Get
                Return CType(Me(Me.tabletbl_component_data.cd_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_component_data.cd_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property cd_name() As String
            Get
                Return CType(Me(Me.tabletbl_component_data.cd_nameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_component_data.cd_nameColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property cd_value() As String
            Get
                Return CType(Me(Me.tabletbl_component_data.cd_valueColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_component_data.cd_valueColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property cd_comp_num() As Long
            Get
                Return CType(Me(Me.tabletbl_component_data.cd_comp_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_component_data.cd_comp_numColumn) = Value
            End Set
        End Property

    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_eventRow
        Inherits DataRow

        Private tabletbl_event As tbl_eventDataTable

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
            Me.tabletbl_event = CType(Me.Table, tbl_eventDataTable)
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ev_num() As Long
            Get
                Return CType(Me(Me.tabletbl_event.ev_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_event.ev_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ev_code() As String
            Get
                Return CType(Me(Me.tabletbl_event.ev_codeColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_event.ev_codeColumn) = value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ev_sc_num() As Long
            Get
                Return CType(Me(Me.tabletbl_event.ev_sc_numColumn), Long)
            End Get
            Set(ByVal Value As Long)
                Me(Me.tabletbl_event.ev_sc_numColumn) = Value
            End Set
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ev_name() As String
            Get
                Return CType(Me(Me.tabletbl_event.ev_nameColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tabletbl_event.ev_nameColumn) = value
            End Set
        End Property

    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_roomRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_roomRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_roomRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_roomRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_componentRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_componentRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_componentRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_componentRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenarioRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_scenarioRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_scenarioRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_scenarioRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_scenario_actionRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_scenario_actionRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_scenario_actionRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_scenario_actionRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_component_dataRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_component_dataRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_component_dataRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_component_dataRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    '''<summary>
    '''Row event argument class
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")> _
    Public Class tbl_eventRowChangeEvent
        Inherits EventArgs

        Private eventRow As tbl_eventRow

        Private eventAction As DataRowAction

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New(ByVal row As tbl_eventRow, ByVal action As DataRowAction)
            MyBase.New()
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Row() As tbl_eventRow
            Get
                Return Me.eventRow
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Action() As DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
