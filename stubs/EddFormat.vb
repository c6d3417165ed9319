' Stands in for the host's format definition and its sections (EarthSoft.EDP): the definition is a DataSet
' built from the format's schema file, each section an EddTable of EddColumns with a Line column added,
' and the host's way of loading an EDD folder into it.
Imports System.IO
Imports System.Linq
Imports System.Xml.Schema

Namespace EarthSoft.EDP
    Public Class EddFormatDefinition
        Inherits DataSet

        Public package As EddPackage
        ''' <summary>The format's schema, compiled, so its includes are readable.</summary>
        Public Schema As XmlSchema
        ''' <summary>Prefixes of a row's first field that mark it as a comment.</summary>
        Public CommentIndicator As New List(Of String)(New String() {"#"})
        Public EddFilename As String = ""

        Public Sub New(schemaFile As String, package As EddPackage)
            Me.package = package
            Dim schemas As New XmlSchemaSet
            Schema = schemas.Add(Nothing, schemaFile)
            schemas.Compile()
            Dim plain As New DataSet
            plain.ReadXmlSchema(schemaFile)
            DataSetName = plain.DataSetName
            ' Rows arrive one field at a time and children may come before parents, so nothing is enforced.
            EnforceConstraints = False
            For Each source As DataTable In plain.Tables
                Dim table As New EddTable(source.TableName)
                For Each column As DataColumn In source.Columns
                    table.Columns.Add(New EddColumn(column.ColumnName, column.DataType) With {.DefinedLength = Math.Max(column.MaxLength, 0)})
                Next
                table.Columns.Add("Line", GetType(Integer))
                table.PrimaryKey = source.PrimaryKey.Select(Function(c) table.Columns(c.ColumnName)).ToArray
                Tables.Add(table)
            Next
            For Each relation As DataRelation In plain.Relations
                Relations.Add(New EddRelation(relation, OwnColumns(relation.ParentColumns), OwnColumns(relation.ChildColumns)))
            Next
        End Sub

        Private Function OwnColumns(columns As DataColumn()) As DataColumn()
            Return columns.Select(Function(c) Tables(c.Table.TableName).Columns(c.ColumnName)).ToArray
        End Function

        Public Function IsCommentRow(row As DataRow) As Boolean
            Dim first As String = row(0).ToString
            Return CommentIndicator.Any(Function(indicator) first.StartsWith(indicator))
        End Function

        ''' <summary>
        ''' Loads an EDD folder as the host does: one tab-delimited file a section, named after it, with a
        ''' header line of field names. Each section gets BeforeDataLoad, then each row is added and its
        ''' fields set one by one, then AfterDataLoad. Returns the sections loaded.
        ''' </summary>
        Public Function LoadFolder(folder As String) As List(Of EddTable)
            If Not Directory.Exists(folder) Then Throw New DirectoryNotFoundException("No EDD folder at " & folder)
            EddFilename = folder
            Dim loaded As New List(Of EddTable)
            For Each table As EddTable In Tables
                Dim file As String = Path.Combine(folder, table.TableName & ".txt")
                If Not IO.File.Exists(file) Then Continue For
                Dim lines() As String = IO.File.ReadAllLines(file)
                If lines.Length = 0 Then Continue For
                Dim fields() As String = lines(0).Split(ControlChars.Tab)
                table.RaiseBeforeDataLoad()
                For lineIndex As Integer = 1 To lines.Length - 1
                    If lines(lineIndex).Trim.Length = 0 Then Continue For
                    Dim values() As String = lines(lineIndex).Split(ControlChars.Tab)
                    Dim row As DataRow = table.NewRow
                    table.Rows.Add(row)
                    row("Line") = lineIndex + 1
                    For i As Integer = 0 To Math.Min(fields.Length, values.Length) - 1
                        If values(i).Length > 0 Then row(fields(i).Trim) = values(i)
                    Next
                Next
                table.RaiseAfterDataLoad()
                loaded.Add(table)
            Next
            Return loaded
        End Function
    End Class

    Public Class EddPackage
        Inherits DataSet

        Public Connection As EarthSoft.Common.Data.Connection

        ''' <summary>The reference tables the host fills into the package when it opens a facility.</summary>
        Public Shared ReadOnly FacilityTables() As String = {"dt_facility", "dt_location", "dt_subfacility", "dt_equipment",
            "dt_building", "dt_task", "dt_treatment", "dt_cost", "rt_sample_type", "rt_matrix", "rt_county", "rt_analyte",
            "rt_unit_conversion_factor", "rt_remap_detail", "rt_company", "st_group_type"}

        ''' <summary>Opens a facility: fills the reference tables from the connection, keyed as in the database. With no connection the package starts empty.</summary>
        Public Sub New(connection As EarthSoft.Common.Data.Connection)
            Me.Connection = connection
            If connection Is Nothing Then Return
            For Each name As String In FacilityTables
                connection.Fill(Me, name, New EarthSoft.Common.Data.SafeSqlString("select * from " & name))
            Next
        End Sub
    End Class

    Public Class EddTable
        Inherits DataTable

        Public Event BeforeDataLoad(table As EddTable)
        Public Event AfterDataLoad(table As EddTable)
        Public ReadOnly TAKs As New TableAlternateKeys

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Friend Sub RaiseBeforeDataLoad()
            RaiseEvent BeforeDataLoad(Me)
        End Sub

        Friend Sub RaiseAfterDataLoad()
            RaiseEvent AfterDataLoad(Me)
        End Sub

        ''' <summary>The section's relations to its parents: adding one already there, or removing one that is not, does nothing.</summary>
        Public Shadows ReadOnly Property ParentRelations As EddRelations
            Get
                Return New EddRelations(MyBase.ParentRelations)
            End Get
        End Property

        Public Shadows ReadOnly Property ChildRelations As EddRelations
            Get
                Return New EddRelations(MyBase.ChildRelations)
            End Get
        End Property
    End Class

    ''' <summary>The alternate keys a section maps to its target (empty when unset).</summary>
    Public Class TableAlternateKeys
        Public sys_sample_code As String = ""
    End Class

    Public Class EddRelations
        Private ReadOnly _relations As DataRelationCollection

        Public Sub New(relations As DataRelationCollection)
            _relations = relations
        End Sub

        Default Public ReadOnly Property Item(name As String) As EddRelation
            Get
                Return CType(_relations(name), EddRelation)
            End Get
        End Property

        Public Sub Add(relation As DataRelation)
            If _relations.Contains(relation.RelationName) Then Return
            _relations.Add(relation)
            For Each column As EddColumn In relation.ChildColumns.OfType(Of EddColumn)()
                If column.ParentRelations Is Nothing Then column.ParentRelations = New List(Of DataRelation)
                column.ParentRelations.Add(relation)
            Next
        End Sub

        Public Sub Remove(name As String)
            If Not _relations.Contains(name) Then Return
            Dim relation As DataRelation = _relations(name)
            _relations.Remove(relation)
            For Each column As EddColumn In relation.ChildColumns.OfType(Of EddColumn)()
                If column.ParentRelations IsNot Nothing Then column.ParentRelations.Remove(relation)
            Next
        End Sub
    End Class

    Public Class EddColumn
        Inherits DataColumn

        ''' <summary>The list the column's values are chosen from, if any.</summary>
        Public Property Lookup As EddLookup
        ''' <summary>The field's length in the format (0 when not limited).</summary>
        Public Property DefinedLength As Integer
        ''' <summary>The relations that check this column against a parent section.</summary>
        Public Property ParentRelations As List(Of DataRelation)

        Public Sub New()
        End Sub

        Public Sub New(name As String, type As Type)
            MyBase.New(name, type)
        End Sub
    End Class

    ''' <summary>A relation between sections, made without constraints.</summary>
    Public Class EddRelation
        Inherits DataRelation

        Public Sub New(relation As DataRelation, parentColumns() As DataColumn, childColumns() As DataColumn)
            MyBase.New(relation.RelationName, parentColumns, childColumns, False)
        End Sub

        Public Function GetParentRow(childRow As DataRow) As DataRow
            Return childRow.GetParentRow(Me)
        End Function

        Public Function GetChildRows(parentRow As DataRow) As DataRow()
            Return parentRow.GetChildRows(Me)
        End Function
    End Class

    Public Class EddLookup
        Public ReadOnly ValueColumn As String
        Public ReadOnly Filter As String
        Public ReadOnly DisplayColumn As String
        Public ReadOnly Table As DataTable

        Public Sub New(valueColumn As String, filter As String, displayColumn As String, table As DataTable)
            Me.ValueColumn = valueColumn
            Me.Filter = filter
            Me.DisplayColumn = displayColumn
            Me.Table = table
        End Sub
    End Class

    Public NotInheritable Class EddProperties
        ''' <summary>A lookup table is hidden from the user's list of tables.</summary>
        Public Shared Property IsLookup(table As DataTable) As Boolean
            Get
                Return table.ExtendedProperties.Contains("IsLookup") AndAlso CBool(table.ExtendedProperties("IsLookup"))
            End Get
            Set(value As Boolean)
                table.ExtendedProperties("IsLookup") = value
            End Set
        End Property
    End Class
End Namespace
