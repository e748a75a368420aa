' A typed ADO.NET DataSet holding two tables, "Cabecera" and "Detalle", and caching direct
' references to them and to Cabecera's sixty columns. A new set builds both tables through
' InitClass. A deserialized or XML-read set is rebuilt from the stored schema: it wraps the named
' tables in typed classes, merges the schema into them, then loads data. InitVars is the shared
' step that re-binds every cached field to whatever tables and columns are currently in the
' collections. It must run after any operation that replaces tables or columns (Clone, Merge,
' removal), or the typed properties return stale or Nothing references.
Imports System.Runtime.Serialization
Imports System.Xml

<Serializable(), System.ComponentModel.DesignerCategoryAttribute("code"), System.ComponentModel.ToolboxItem(True), System.Diagnostics.DebuggerStepThrough()> _
Partial Public Class DsBalance
	Inherits DataSet

#Region " Miembros fuertemente tipados "

	''' <summary>
	''' Cached references to the tables named "Cabecera" and "Detalle". They are Nothing when a
	''' loaded schema lacked that table, and are kept in step with Tables by InitVars.
	''' </summary>
	Private tableCabecera As CabeceraDataTable
	Private tableDetalle As DetalleDataTable

#End Region

	''' <summary>
	''' InitClass runs first so both tables exist; only then is SchemaChanged hooked to Tables and
	''' Relations, so that later removals refresh the cached table fields.
	''' </summary>
	Public Sub New()
		MyBase.New()
		InitClass()
		Dim schemaChangedHandler As New System.ComponentModel.CollectionChangeEventHandler(AddressOf Me.SchemaChanged)
		AddHandler Tables.CollectionChanged, schemaChangedHandler
		AddHandler Relations.CollectionChanged, schemaChangedHandler
	End Sub

	''' <summary>
	''' Deserialization constructor. When the payload carries a schema string, the typed tables are
	''' recreated from it and the set's own settings are copied; otherwise the default layout from
	''' InitClass is used. In both cases the serialized rows are loaded afterwards by
	''' GetSerializationData.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		' CStr of a missing or Nothing value yields Nothing, which sends control to the InitClass
		' fallback below.
		Dim strSchema As String = CStr(info.GetValue("XmlSchema", GetType(System.String)))
		If Not (strSchema Is Nothing) Then
			Dim ds As New DataSet
			ds.ReadXmlSchema(New XmlTextReader(New System.IO.StringReader(strSchema)))
			' Wrapping the schema's table copies only table-level settings (see the DataTable
			' constructor below); the columns arrive later through the Merge call.
			If Not (ds.Tables("Cabecera") Is Nothing) Then
				Me.Tables.Add(New CabeceraDataTable(ds.Tables("Cabecera")))
			End If
			If Not (ds.Tables("Detalle") Is Nothing) Then
				Me.Tables.Add(New DetalleDataTable(ds.Tables("Detalle")))
			End If
			' Dataset-level settings are taken from the parsed schema rather than the InitClass
			' defaults, so a round trip keeps the sender's name, namespace, locale and constraint
			' mode.
			Me.DataSetName = ds.DataSetName
			Me.Prefix = ds.Prefix
			Me.Namespace = ds.Namespace
			Me.Locale = ds.Locale
			Me.CaseSensitive = ds.CaseSensitive
			Me.EnforceConstraints = ds.EnforceConstraints
			' With preserveChanges False and MissingSchemaAction.Add, Merge adds the schema's
			' columns, constraints and relations into the typed tables just added, matched by
			' name; any other table in the schema is added as a plain DataTable.
			Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
			' Columns only exist after the merge, so the cached table and column fields are bound
			' here and not earlier.
			Me.InitVars()
		Else
			Me.InitClass()
		End If
		' Fills the tables built above with the serialized data, so it must follow the schema
		' rebuild in both branches.
		Me.GetSerializationData(info, context)
		Dim schemaChangedHandler As New System.ComponentModel.CollectionChangeEventHandler(AddressOf Me.SchemaChanged)
		AddHandler Tables.CollectionChanged, schemaChangedHandler
		AddHandler Relations.CollectionChanged, schemaChangedHandler
	End Sub

	''' <summary>
	''' Hidden from the property grid; the designer treats the table's contents, not the reference,
	''' as what to persist.
	''' </summary>
	<System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
	Public ReadOnly Property Cabecera() As CabeceraDataTable
		Get
			' May be Nothing when the set was rebuilt from a schema or XML without a "Cabecera"
			' table.
			Return Me.tableCabecera
		End Get
	End Property

	<System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
	Public ReadOnly Property Detalle() As DetalleDataTable
		Get
			Return Me.tableDetalle
		End Get
	End Property

	''' <summary>
	''' MyBase.Clone produces a new DsBalance with copied structure, but its cached fields are not
	''' bound to its own tables, so InitVars re-binds them before the copy is returned.
	''' </summary>
	Public Overrides Function Clone() As DataSet
		Dim cln As DsBalance = CType(MyBase.Clone, DsBalance)
		cln.InitVars()
		Return cln
	End Function

	''' <summary>
	''' Returning False keeps designer serialization from writing Tables and Relations separately;
	''' the layout comes from InitClass or from the schema instead.
	''' </summary>
	Protected Overrides Function ShouldSerializeTables() As Boolean
		Return False
	End Function

	Protected Overrides Function ShouldSerializeRelations() As Boolean
		Return False
	End Function

	''' <summary>
	''' Called when the set is read through XML serialization; it follows the same rebuild sequence
	''' as the deserialization constructor, but ReadXml reads schema and rows together from the
	''' reader.
	''' </summary>
	Protected Overrides Sub ReadXmlSerializable(ByVal reader As XmlReader)
		' Reset empties the set first so adding typed tables named "Cabecera" and "Detalle" does
		' not collide with existing ones.
		Me.Reset()
		Dim ds As New DataSet
		ds.ReadXml(reader)
		If Not (ds.Tables("Cabecera") Is Nothing) Then
			Me.Tables.Add(New CabeceraDataTable(ds.Tables("Cabecera")))
		End If
		If Not (ds.Tables("Detalle") Is Nothing) Then
			Me.Tables.Add(New DetalleDataTable(ds.Tables("Detalle")))
		End If
		Me.DataSetName = ds.DataSetName
		Me.Prefix = ds.Prefix
		Me.Namespace = ds.Namespace
		Me.Locale = ds.Locale
		Me.CaseSensitive = ds.CaseSensitive
		Me.EnforceConstraints = ds.EnforceConstraints
		Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
		Me.InitVars()
	End Sub

	''' <summary>
	''' The schema is written to an in-memory stream with WriteXmlSchema and parsed back into an
	''' XmlSchema object for the XML serializer.
	''' </summary>
	Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
		Dim stream As New System.IO.MemoryStream
		WriteXmlSchema(New XmlTextWriter(stream, Nothing))
		' Rewinds the stream after writing; without this the reader would start at the end and
		' find no schema.
		stream.Position = 0
		Return System.Xml.Schema.XmlSchema.Read(New XmlTextReader(stream), Nothing)
	End Function

	''' <summary>
	''' Looks up each table by name. A missing table gives Nothing and skips the column binding. A
	''' table with that name that is not the typed class makes the CType conversion throw
	''' InvalidCastException.
	''' </summary>
	Friend Sub InitVars()
		Me.tableCabecera = CType(Tables("Cabecera"), CabeceraDataTable)
		If Not (Me.tableCabecera Is Nothing) Then
			Me.tableCabecera.InitVars()
		End If
		Me.tableDetalle = CType(Tables("Detalle"), DetalleDataTable)
		If Not (Me.tableDetalle Is Nothing) Then
			Me.tableDetalle.InitVars()
		End If
	End Sub

	''' <summary>
	''' Sets the defaults for a freshly constructed set. The fixed en-US locale keeps
	''' culture-sensitive sorting and comparison independent of the machine's culture. CaseSensitive
	''' False makes string comparisons in the set ignore case.
	''' </summary>
	Private Sub InitClass()
		Me.DataSetName = "DsBalance"
		Me.Prefix = ""
		Me.Namespace = "http://tempuri.org/DsBalance.xsd"
		Me.Locale = New System.Globalization.CultureInfo("en-US")
		Me.CaseSensitive = False
		Me.EnforceConstraints = True

		' The fields are assigned directly when the tables are created, so no InitVars call is
		' needed on this path.
		Me.tableCabecera = New CabeceraDataTable
		Tables.Add(Me.tableCabecera)
		Me.tableDetalle = New DetalleDataTable
		Tables.Add(Me.tableDetalle)
	End Sub

	''' <summary>
	''' Returning False stops the designer from persisting the Cabecera and Detalle properties on
	''' their own, matching ShouldSerializeTables.
	''' </summary>
	Private Function ShouldSerializeCabecera() As Boolean
		Return False
	End Function

	Private Function ShouldSerializeDetalle() As Boolean
		Return False
	End Function

	''' <summary>
	''' Only removals trigger a refresh, so a removed table does not stay reachable through Cabecera
	''' or Detalle. A table added later under one of those names is not picked up until InitVars
	''' runs by another path.
	''' </summary>
	Private Sub SchemaChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
		If e.Action = System.ComponentModel.CollectionChangeAction.Remove Then
			Me.InitVars()
		End If
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Partial Public Class CabeceraDataTable
		Inherits DataTable
		Implements System.Collections.IEnumerable

		''' <summary>
		''' Cached column references: forty Campo columns followed by twenty Numero columns.
		''' InitVars fills them by column name, and each is Nothing when the table has no column of
		''' that name.
		''' </summary>
		Private columnCampo1 As DataColumn
		Private columnCampo2 As DataColumn
		Private columnCampo3 As DataColumn
		Private columnCampo4 As DataColumn
		Private columnCampo5 As DataColumn
		Private columnCampo6 As DataColumn
		Private columnCampo7 As DataColumn
		Private columnCampo8 As DataColumn
		Private columnCampo9 As DataColumn
		Private columnCampo10 As DataColumn
		Private columnCampo11 As DataColumn
		Private columnCampo12 As DataColumn
		Private columnCampo13 As DataColumn
		Private columnCampo14 As DataColumn
		Private columnCampo15 As DataColumn
		Private columnCampo16 As DataColumn
		Private columnCampo17 As DataColumn
		Private columnCampo18 As DataColumn
		Private columnCampo19 As DataColumn
		Private columnCampo20 As DataColumn
		Private columnCampo21 As DataColumn
		Private columnCampo22 As DataColumn
		Private columnCampo23 As DataColumn
		Private columnCampo24 As DataColumn
		Private columnCampo25 As DataColumn
		Private columnCampo26 As DataColumn
		Private columnCampo27 As DataColumn
		Private columnCampo28 As DataColumn
		Private columnCampo29 As DataColumn
		Private columnCampo30 As DataColumn
		Private columnCampo31 As DataColumn
		Private columnCampo32 As DataColumn
		Private columnCampo33 As DataColumn
		Private columnCampo34 As DataColumn
		Private columnCampo35 As DataColumn
		Private columnCampo36 As DataColumn
		Private columnCampo37 As DataColumn
		Private columnCampo38 As DataColumn
		Private columnCampo39 As DataColumn
		Private columnCampo40 As DataColumn
		Private columnNumero1 As DataColumn
		Private columnNumero2 As DataColumn
		Private columnNumero3 As DataColumn
		Private columnNumero4 As DataColumn
		Private columnNumero5 As DataColumn
		Private columnNumero6 As DataColumn
		Private columnNumero7 As DataColumn
		Private columnNumero8 As DataColumn
		Private columnNumero9 As DataColumn
		Private columnNumero10 As DataColumn
		Private columnNumero11 As DataColumn
		Private columnNumero12 As DataColumn
		Private columnNumero13 As DataColumn
		Private columnNumero14 As DataColumn
		Private columnNumero15 As DataColumn
		Private columnNumero16 As DataColumn
		Private columnNumero17 As DataColumn
		Private columnNumero18 As DataColumn
		Private columnNumero19 As DataColumn
		Private columnNumero20 As DataColumn

		''' <summary>
		''' Names the table "Cabecera" and builds its columns through InitClass; CreateInstance
		''' relies on this constructor.
		''' </summary>
		Friend Sub New()
			MyBase.New("Cabecera")
			Me.InitClass()
		End Sub

		''' <summary>
		''' Copies only table-level settings from a schema table, not its columns or rows.
		''' CaseSensitive, Locale and Namespace are set only when they differ from the source's
		''' DataSet, so otherwise the values are inherited from the set this table joins. The source
		''' table must belong to a DataSet, since table.DataSet is dereferenced.
		''' </summary>
		Friend Sub New(ByVal table As DataTable)
			MyBase.New(table.TableName)
			If table.CaseSensitive <> table.DataSet.CaseSensitive Then
				Me.CaseSensitive = table.CaseSensitive
			End If
			' Locales are compared by culture name: "en-US" against "en-US" counts as equal and
			' leaves Locale unset here.
			If Not (table.Locale.ToString = table.DataSet.Locale.ToString) Then
				Me.Locale = table.Locale
			End If
			If Not (table.Namespace = table.DataSet.Namespace) Then
				Me.Namespace = table.Namespace
			End If
			Me.Prefix = table.Prefix
			Me.MinimumCapacity = table.MinimumCapacity
			Me.DisplayExpression = table.DisplayExpression
		End Sub

		''' <summary>
		''' Row count, equal to Rows.Count; hidden from the property grid.
		''' </summary>
		<System.ComponentModel.Browsable(False)> _
		Public ReadOnly Property Count() As Integer
			Get
				Return Me.Rows.Count
			End Get
		End Property

		''' <summary>
		''' Friend accessors to the cached columns; each returns Nothing until InitVars has run on a
		''' table that has that column.
		''' </summary>
		Friend ReadOnly Property Campo1Column() As DataColumn
			Get
				Return Me.columnCampo1
			End Get
		End Property

		Friend ReadOnly Property Campo2Column() As DataColumn
			Get
				Return Me.columnCampo2
			End Get
		End Property

		Friend ReadOnly Property Campo3Column() As DataColumn
			Get
				Return Me.columnCampo3
			End Get
		End Property

		Friend ReadOnly Property Campo4Column() As DataColumn
			Get
				Return Me.columnCampo4
			End Get
		End Property

		Friend ReadOnly Property Campo5Column() As DataColumn
			Get
				Return Me.columnCampo5
			End Get
		End Property

		Friend ReadOnly Property Campo6Column() As DataColumn
			Get
				Return Me.columnCampo6
			End Get
		End Property

		Friend ReadOnly Property Campo7Column() As DataColumn
			Get
				Return Me.columnCampo7
			End Get
		End Property

		Friend ReadOnly Property Campo8Column() As DataColumn
			Get
				Return Me.columnCampo8
			End Get
		End Property

		Friend ReadOnly Property Campo9Column() As DataColumn
			Get
				Return Me.columnCampo9
			End Get
		End Property

		Friend ReadOnly Property Campo10Column() As DataColumn
			Get
				Return Me.columnCampo10
			End Get
		End Property

		Friend ReadOnly Property Campo11Column() As DataColumn
			Get
				Return Me.columnCampo11
			End Get
		End Property

		Friend ReadOnly Property Campo12Column() As DataColumn
			Get
				Return Me.columnCampo12
			End Get
		End Property

		Friend ReadOnly Property Campo13Column() As DataColumn
			Get
				Return Me.columnCampo13
			End Get
		End Property

		Friend ReadOnly Property Campo14Column() As DataColumn
			Get
				Return Me.columnCampo14
			End Get
		End Property

		Friend ReadOnly Property Campo15Column() As DataColumn
			Get
				Return Me.columnCampo15
			End Get
		End Property

		Friend ReadOnly Property Campo16Column() As DataColumn
			Get
				Return Me.columnCampo16
			End Get
		End Property

		Friend ReadOnly Property Campo17Column() As DataColumn
			Get
				Return Me.columnCampo17
			End Get
		End Property

		Friend ReadOnly Property Campo18Column() As DataColumn
			Get
				Return Me.columnCampo18
			End Get
		End Property

		Friend ReadOnly Property Campo19Column() As DataColumn
			Get
				Return Me.columnCampo19
			End Get
		End Property

		Friend ReadOnly Property Campo20Column() As DataColumn
			Get
				Return Me.columnCampo20
			End Get
		End Property

		Friend ReadOnly Property Campo21Column() As DataColumn
			Get
				Return Me.columnCampo21
			End Get
		End Property

		Friend ReadOnly Property Campo22Column() As DataColumn
			Get
				Return Me.columnCampo22
			End Get
		End Property

		Friend ReadOnly Property Campo23Column() As DataColumn
			Get
				Return Me.columnCampo23
			End Get
		End Property

		Friend ReadOnly Property Campo24Column() As DataColumn
			Get
				Return Me.columnCampo24
			End Get
		End Property

		Friend ReadOnly Property Campo25Column() As DataColumn
			Get
				Return Me.columnCampo25
			End Get
		End Property

		Friend ReadOnly Property Campo26Column() As DataColumn
			Get
				Return Me.columnCampo26
			End Get
		End Property

		Friend ReadOnly Property Campo27Column() As DataColumn
			Get
				Return Me.columnCampo27
			End Get
		End Property

		Friend ReadOnly Property Campo28Column() As DataColumn
			Get
				Return Me.columnCampo28
			End Get
		End Property

		Friend ReadOnly Property Campo29Column() As DataColumn
			Get
				Return Me.columnCampo29
			End Get
		End Property

		Friend ReadOnly Property Campo30Column() As DataColumn
			Get
				Return Me.columnCampo30
			End Get
		End Property

		Friend ReadOnly Property Campo31Column() As DataColumn
			Get
				Return Me.columnCampo31
			End Get
		End Property

		Friend ReadOnly Property Campo32Column() As DataColumn
			Get
				Return Me.columnCampo32
			End Get
		End Property

		Friend ReadOnly Property Campo33Column() As DataColumn
			Get
				Return Me.columnCampo33
			End Get
		End Property

		Friend ReadOnly Property Campo34Column() As DataColumn
			Get
				Return Me.columnCampo34
			End Get
		End Property

		Friend ReadOnly Property Campo35Column() As DataColumn
			Get
				Return Me.columnCampo35
			End Get
		End Property

		Friend ReadOnly Property Campo36Column() As DataColumn
			Get
				Return Me.columnCampo36
			End Get
		End Property

		Friend ReadOnly Property Campo37Column() As DataColumn
			Get
				Return Me.columnCampo37
			End Get
		End Property

		Friend ReadOnly Property Campo38Column() As DataColumn
			Get
				Return Me.columnCampo38
			End Get
		End Property

		Friend ReadOnly Property Campo39Column() As DataColumn
			Get
				Return Me.columnCampo39
			End Get
		End Property

		Friend ReadOnly Property Campo40Column() As DataColumn
			Get
				Return Me.columnCampo40
			End Get
		End Property

		Friend ReadOnly Property Numero1Column() As DataColumn
			Get
				Return Me.columnNumero1
			End Get
		End Property

		Friend ReadOnly Property Numero2Column() As DataColumn
			Get
				Return Me.columnNumero2
			End Get
		End Property

		Friend ReadOnly Property Numero3Column() As DataColumn
			Get
				Return Me.columnNumero3
			End Get
		End Property

		Friend ReadOnly Property Numero4Column() As DataColumn
			Get
				Return Me.columnNumero4
			End Get
		End Property

		Friend ReadOnly Property Numero5Column() As DataColumn
			Get
				Return Me.columnNumero5
			End Get
		End Property

		Friend ReadOnly Property Numero6Column() As DataColumn
			Get
				Return Me.columnNumero6
			End Get
		End Property

		Friend ReadOnly Property Numero7Column() As DataColumn
			Get
				Return Me.columnNumero7
			End Get
		End Property

		Friend ReadOnly Property Numero8Column() As DataColumn
			Get
				Return Me.columnNumero8
			End Get
		End Property

		Friend ReadOnly Property Numero9Column() As DataColumn
			Get
				Return Me.columnNumero9
			End Get
		End Property

		Friend ReadOnly Property Numero10Column() As DataColumn
			Get
				Return Me.columnNumero10
			End Get
		End Property

		Friend ReadOnly Property Numero11Column() As DataColumn
			Get
				Return Me.columnNumero11
			End Get
		End Property

		Friend ReadOnly Property Numero12Column() As DataColumn
			Get
				Return Me.columnNumero12
			End Get
		End Property

		Friend ReadOnly Property Numero13Column() As DataColumn
			Get
				Return Me.columnNumero13
			End Get
		End Property

		Friend ReadOnly Property Numero14Column() As DataColumn
			Get
				Return Me.columnNumero14
			End Get
		End Property

		Friend ReadOnly Property Numero15Column() As DataColumn
			Get
				Return Me.columnNumero15
			End Get
		End Property

		Friend ReadOnly Property Numero16Column() As DataColumn
			Get
				Return Me.columnNumero16
			End Get
		End Property

		Friend ReadOnly Property Numero17Column() As DataColumn
			Get
				Return Me.columnNumero17
			End Get
		End Property

		Friend ReadOnly Property Numero18Column() As DataColumn
			Get
				Return Me.columnNumero18
			End Get
		End Property

		Friend ReadOnly Property Numero19Column() As DataColumn
			Get
				Return Me.columnNumero19
			End Get
		End Property

		Friend ReadOnly Property Numero20Column() As DataColumn
			Get
				Return Me.columnNumero20
			End Get
		End Property

		''' <summary>
		''' Indexes into Rows and casts the row. An index outside 0 to Count-1 throws from the Rows
		''' collection, and a row that is not a CabeceraRow throws on the cast.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal index As Integer) As CabeceraRow
			Get
				Return CType(Me.Rows(index), CabeceraRow)
			End Get
		End Property

		Public Event CabeceraRowChanging As CabeceraRowChangeEventHandler

		Public Event CabeceraRowDeleted As CabeceraRowChangeEventHandler

		Public Event CabeceraRowDeleting As CabeceraRowChangeEventHandler

		Public Event CabeceraRowChanged As CabeceraRowChangeEventHandler

		''' <summary>
		''' Adds a row that already exists. DataRowCollection.Add rejects a row that already belongs
		''' to a table, so the row should come from this table's NewRow.
		''' </summary>
		Public Overloads Sub AddCabeceraRow(ByVal row As CabeceraRow)
			Me.Rows.Add(row)
		End Sub

		''' <summary>
		''' Creates a row from this table and fills all sixty values at once, then appends it.
		''' </summary>
		Public Overloads Function AddCabeceraRow(ByVal Campo1 As String, ByVal Campo2 As String, ByVal Campo3 As String, ByVal Campo4 As String, ByVal Campo5 As String, ByVal Campo6 As String, ByVal Campo7 As String, ByVal Campo8 As String, ByVal Campo9 As String, ByVal Campo10 As String, ByVal Campo11 As String, ByVal Campo12 As String, ByVal Campo13 As String, ByVal Campo14 As String, ByVal Campo15 As String, ByVal Campo16 As String, ByVal Campo17 As String, ByVal Campo18 As String, ByVal Campo19 As String, ByVal Campo20 As String, ByVal Campo21 As String, ByVal Campo22 As String, ByVal Campo23 As String, ByVal Campo24 As String, ByVal Campo25 As String, ByVal Campo26 As String, ByVal Campo27 As String, ByVal Campo28 As String, ByVal Campo29 As String, ByVal Campo30 As String, ByVal Campo31 As String, ByVal Campo32 As String, ByVal Campo33 As String, ByVal Campo34 As String, ByVal Campo35 As String, ByVal Campo36 As String, ByVal Campo37 As String, ByVal Campo38 As String, ByVal Campo39 As String, ByVal Campo40 As String, ByVal Numero1 As Decimal, ByVal Numero2 As Decimal, ByVal Numero3 As Decimal, ByVal Numero4 As Decimal, ByVal Numero5 As Decimal, ByVal Numero6 As Decimal, ByVal Numero7 As Decimal, ByVal Numero8 As Decimal, ByVal Numero9 As Decimal, ByVal Numero10 As Decimal, ByVal Numero11 As Decimal, ByVal Numero12 As Decimal, ByVal Numero13 As Decimal, ByVal Numero14 As Decimal, ByVal Numero15 As Decimal, ByVal Numero16 As Decimal, ByVal Numero17 As Decimal, ByVal Numero18 As Decimal, ByVal Numero19 As Decimal, ByVal Numero20 As Decimal) As CabeceraRow
			Dim rowCabeceraRow As CabeceraRow = CType(Me.NewRow, CabeceraRow)
			' ItemArray assigns by position, so the argument order must match the column order.
			' Campo1 to Campo40 land at indexes 0 to 39, and Numero1 lands at index 40, Numero20
			' at 59. Values are converted to each column's type, and a failed conversion throws
			' before the row is added.
			rowCabeceraRow.ItemArray = New Object() {Campo1, Campo2, Campo3, Campo4, Campo5, Campo6, Campo7, Campo8, Campo9, Campo10, Campo11, Campo12, Campo13, Campo14, Campo15, Campo16, Campo17, Campo18, Campo19, Campo20, Campo21, Campo22, Campo23, Campo24, Campo25, Campo26, Campo27, Campo28, Campo29, Campo30, Campo31, Campo32, Campo33, Campo34, Campo35, Campo36, Campo37, Campo38, Campo39, Campo40, Numero1, Numero2, Numero3, Numero4, Numero5, Numero6, Numero7, Numero8, Numero9, Numero10, Numero11, Numero12, Numero13, Numero14, Numero15, Numero16, Numero17, Numero18, Numero19, Numero20}
			' The row becomes part of the table only here; with EnforceConstraints on, a
			' constraint violation throws at this point.
			Me.Rows.Add(rowCabeceraRow)
			Return rowCabeceraRow
		End Function

		''' <summary>
		''' Enumerates the underlying DataRow objects, so For Each over the table yields Object
		''' items that callers cast to CabeceraRow.
		''' </summary>
		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return Me.Rows.GetEnumerator
		End Function

		''' <summary>
		''' As with the set's Clone, the copy's cached column fields are re-bound to its own
		''' columns.
		''' </summary>
		Public Overrides Function Clone() As DataTable
			Dim cln As CabeceraDataTable = CType(MyBase.Clone, CabeceraDataTable)
			cln.InitVars()
			Return cln
		End Function

		''' <summary>
		''' Base DataTable copy operations call this to create the new instance, so copies stay
		''' CabeceraDataTable rather than plain DataTable.
		''' </summary>
		Protected Overrides Function CreateInstance() As DataTable
			Return New CabeceraDataTable
		End Function

		''' <summary>
		''' Re-binds every column field by name. It must run after the columns exist, for example
		''' after the Merge in the set's rebuild or after Clone. A name not present in Columns
		''' yields Nothing rather than an error.
		''' </summary>
		Friend Sub InitVars()
			Me.columnCampo1 = MyBase.Columns("Campo1")
			Me.columnCampo2 = MyBase.Columns("Campo2")
			Me.columnCampo3 = MyBase.Columns("Campo3")
			Me.columnCampo4 = MyBase.Columns("Campo4")
			Me.columnCampo5 = MyBase.Columns("Campo5")
			Me.columnCampo6 = MyBase.Columns("Campo6")
			Me.columnCampo7 = MyBase.Columns("Campo7")
			Me.columnCampo8 = MyBase.Columns("Campo8")
			Me.columnCampo9 = MyBase.Columns("Campo9")
			Me.columnCampo10 = MyBase.Columns("Campo10")
			Me.columnCampo11 = MyBase.Columns("Campo11")
			Me.columnCampo12 = MyBase.Columns("Campo12")
			Me.columnCampo13 = MyBase.Columns("Campo13")
			Me.columnCampo14 = MyBase.Columns("Campo14")
			Me.columnCampo15 = MyBase.Columns("Campo15")
			Me.columnCampo16 = MyBase.Columns("Campo16")
			Me.columnCampo17 = MyBase.Columns("Campo17")
			Me.columnCampo18 = MyBase.Columns("Campo18")
			Me.columnCampo19 = MyBase.Columns("Campo19")
			Me.columnCampo20 = MyBase.Columns("Campo20")
			Me.columnCampo21 = MyBase.Columns("Campo21")
			Me.columnCampo22 = MyBase.Columns("Campo22")
			Me.columnCampo23 = MyBase.Columns("Campo23")
			Me.columnCampo24 = MyBase.Columns("Campo24")
			Me.columnCampo25 = MyBase.Columns("Campo25")
			Me.columnCampo26 = MyBase.Columns("Campo26")
			Me.columnCampo27 = MyBase.Columns("Campo27")
			Me.columnCampo28 = MyBase.Columns("Campo28")
			Me.columnCampo29 = MyBase.Columns("Campo29")
			Me.columnCampo30 = MyBase.Columns("Campo30")
			Me.columnCampo31 = MyBase.Columns("Campo31")
			Me.columnCampo32 = MyBase.Columns("Campo32")
			Me.columnCampo33 = MyBase.Columns("Campo33")
			Me.columnCampo34 = MyBase.Columns("Campo34")
			Me.columnCampo35 = MyBase.Columns("Campo35")
			Me.columnCampo36 = MyBase.Columns("Campo36")
			Me.columnCampo37 = MyBase.Columns("Campo37")
			Me.columnCampo38 = MyBase.Columns("Campo38")
			Me.columnCampo39 = MyBase.Columns("Campo39")
			Me.columnCampo40 = MyBase.Columns("Campo40")
			' The Numero columns follow the Campo columns, matching the positions that
			' AddCabeceraRow uses in ItemArray.
			Me.columnNumero1 = MyBase.Columns("Numero1")
			Me.columnNumero2 = MyBase.Columns("Numero2")
			Me.columnNumero3 = MyBase.Columns("Numero3")
			Me.columnNumero4 = MyBase.Columns("Numero4")
			Me.columnNumero5 = MyBase.Columns("Numero5")
			Me.columnNumero6 = MyBase.Columns("Numero6")
			Me.columnNumero7 = MyBase.Columns("Numero7")
			Me.columnNumero8 = MyBase.Columns("Numero8")
			Me.columnNumero9 = MyBase.Columns("Numero9")
			Me.columnNumero10 = MyBase.Columns("Numero10")
			Me.columnNumero11 = MyBase.Columns("Numero11")
			Me.columnNumero12 = MyBase.Columns("Numero12")
			Me.columnNumero13 = MyBase.Columns("Numero13")
			Me.columnNumero14 = MyBase.Columns("Numero14")
			Me.columnNumero15 = MyBase.Columns("Numero15")
			Me.columnNumero16 = MyBase.Columns("Numero16")
			Me.columnNumero17 = MyBase.Columns("Numero17")
			Me.columnNumero18 = MyBase.Columns("Numero18")
			Me.columnNumero19 = MyBase.Columns("Numero19")
			Me.columnNumero20 = MyBase.Columns("Numero20")
		End Sub

	End Class

End Class
