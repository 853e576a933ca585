' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not have.
' The classes sit in the global namespace, so the program's code binds to them before
' System.Data.OleDb, and hand the work on to SQLite through Mono.Data.Sqlite: the
' connection string's "Data Source" is the database file.

Public Class OleDbConnection
    Friend Inner As New SqliteConnection

    Public WriteOnly Property ConnectionString As String
        Set(ByVal value As String)
            For Each Part As String In value.Split(";"c)
                If Part.Trim().StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    Inner.ConnectionString = "Data Source=" & Part.Substring(Part.IndexOf("="c) + 1).Trim().Replace("\", "/")
                End If
            Next
        End Set
    End Property

    Public Sub Open()
        Inner.Open()
    End Sub

    Public Sub Close()
        Inner.Close()
    End Sub

    ' Only OleDbSchemaGuid.Tables exists: the tables, TABLE_NAME at index 2.
    Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
        Return Inner.GetSchema("Tables", Array.ConvertAll(restrictions, Function(r) CStr(r)))
    End Function
End Class

Public NotInheritable Class OleDbSchemaGuid
    Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
End Class

Public Class OleDbCommand
    Private ReadOnly Inner As SqliteCommand

    Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
        Inner = New SqliteCommand(cmdText, connection.Inner)
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Inner.ExecuteNonQuery()
    End Function
End Class

Public Class OleDbDataAdapter
    Friend Inner As New SqliteDataAdapter

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
        Inner = New SqliteDataAdapter(selectCommandText, selectConnection.Inner)
    End Sub

    Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
        If Not dataSet.Tables.Contains(srcTable) Then dataSet.Tables.Add(New JetTable(srcTable))
        Return Inner.Fill(dataSet, srcTable)
    End Function

    Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
        Return Inner.Update(dataSet, srcTable)
    End Function
End Class

Public Class OleDbCommandBuilder
    Private Builder As SqliteCommandBuilder

    ' Makes the adapter's INSERT, UPDATE and DELETE commands from its SELECT.
    Public WriteOnly Property DataAdapter As OleDbDataAdapter
        Set(ByVal value As OleDbDataAdapter)
            Builder = New SqliteCommandBuilder(value.Inner)
        End Set
    End Property
End Class

' Mono's DataGridView makes no column for an array-typed field such as EL. A table that the
' adapter makes shows its fields to a grid through JetColumn, array types as Object, so the
' grid has a column for each field, as it has over Jet.
Friend Class JetTable
    Inherits DataTable
    Implements IListSource, ITypedList

    Public Sub New(ByVal tableName As String)
        MyBase.New(tableName)
    End Sub

    Private ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
        Get
            Return False
        End Get
    End Property

    Private Function GetList() As IList Implements IListSource.GetList
        Return New JetView(Me)
    End Function

    Private Function GetItemProperties(ByVal listAccessors As PropertyDescriptor()) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        Dim Props As New List(Of PropertyDescriptor)
        For Each Col As DataColumn In Columns
            Props.Add(New JetColumn(Col))
        Next
        Return New PropertyDescriptorCollection(Props.ToArray())
    End Function

    Private Function GetListName(ByVal listAccessors As PropertyDescriptor()) As String Implements ITypedList.GetListName
        Return TableName
    End Function
End Class

Friend Class JetView
    Inherits DataView
    Implements ITypedList

    Public Sub New(ByVal table As JetTable)
        MyBase.New(table)
    End Sub

    Private Function GetItemProperties(ByVal listAccessors As PropertyDescriptor()) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        Return CType(Table, ITypedList).GetItemProperties(listAccessors)
    End Function

    Private Function GetListName(ByVal listAccessors As PropertyDescriptor()) As String Implements ITypedList.GetListName
        Return Table.TableName
    End Function
End Class

Friend Class JetColumn
    Inherits PropertyDescriptor
    Private ReadOnly Col As DataColumn

    Public Sub New(ByVal column As DataColumn)
        MyBase.New(column.ColumnName, Nothing)
        Col = column
    End Sub

    Public Overrides ReadOnly Property ComponentType As Type
        Get
            Return GetType(DataRowView)
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly As Boolean
        Get
            Return Col.ReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType As Type
        Get
            Return If(Col.DataType.IsArray, GetType(Object), Col.DataType)
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return CType(component, DataRowView)(Col.ColumnName)
    End Function

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        CType(component, DataRowView)(Col.ColumnName) = value
    End Sub

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return False
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return False
    End Function
End Class
