' Stand-in for an Entity Framework 6 provider for PostgreSQL with PostGIS, which no served package
' gives. Written from what Entity Framework calls for this program's jobs: it keeps SQL Server's
' store types, writes PostgreSQL for them and hands the work on to Npgsql and the database.
' Anything the jobs do not need throws NotSupportedException.
Imports System.Data
Imports System.Data.Common
Imports System.Data.Entity.Core.Common
Imports System.Data.Entity.Core.Common.CommandTrees
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Spatial
Imports System.Data.Entity.SqlServer

Namespace Global.Npgsql

    Public Class NpgsqlServices
        Inherits DbProviderServices

        Public Shared ReadOnly Property Instance As New NpgsqlServices()

        Protected Overrides Function GetDbProviderManifestToken(connection As DbConnection) As String
            ' The token is fixed at "2008" without asking the connection, which is a version name
            ' that SQL Server's manifest accepts. Npgsql's provider instead opens the connection
            ' and returns the server's version.
            Return "2008"
        End Function

        Protected Overrides Function GetDbProviderManifest(manifestToken As String) As DbProviderManifest
            Return SqlProviderServices.Instance.GetProviderManifest(manifestToken)
        End Function

        Protected Overrides Function DbGetSpatialServices(manifestToken As String) As DbSpatialServices
            Return DbSpatialServices.Default
        End Function

        Protected Overrides Function GetDbSpatialDataReader(fromReader As DbDataReader, manifestToken As String) As DbSpatialDataReader
            Return New TextSpatialDataReader(fromReader)
        End Function

        Protected Overrides Sub SetDbParameterValue(parameter As DbParameter, parameterType As TypeUsage, value As Object)
            parameter.Value = StoreValue(value)
        End Sub

        Protected Overrides Function DbDatabaseExists(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection) As Boolean
            ' This answers whether every mapped table exists in the database the connection
            ' already names, by counting the matches in information_schema. Npgsql's provider
            ' instead checks whether the database itself exists, by looking up its name in
            ' pg_database.
            Dim names = EntitySets(storeItemCollection).Select(Function(s) s.Table).ToArray()
            Return Run(connection, Function(cmd)
                                       cmd.CommandText = "SELECT count(*) FROM information_schema.tables WHERE table_name = ANY(@names)"
                                       cmd.Parameters.Add(New NpgsqlParameter("names", names))
                                       Return CInt(cmd.ExecuteScalar()) = names.Length
                                   End Function)
        End Function

        Protected Overrides Sub DbCreateDatabase(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection)
            ' Only the tables are created, inside the database the connection already points at.
            ' Npgsql's provider issues CREATE DATABASE first and then builds the tables in the new
            ' database.
            Dim script = DbCreateDatabaseScript(Nothing, storeItemCollection)
            Run(connection, Function(cmd)
                                cmd.CommandText = script
                                Return cmd.ExecuteNonQuery()
                            End Function)
        End Sub

        Protected Overrides Function DbCreateDatabaseScript(providerManifestToken As String, storeItemCollection As StoreItemCollection) As String
            Return String.Concat(EntitySets(storeItemCollection).Select(Function(s) "CREATE TABLE " & Quote(s.Table) & " (" &
                String.Join(", ", s.ElementType.Properties.Select(AddressOf ColumnDefinition)) & ", PRIMARY KEY (" &
                String.Join(", ", s.ElementType.KeyMembers.Select(Function(k) Quote(k.Name))) & "));" & vbLf))
        End Function

        Protected Overrides Function CreateDbCommandDefinition(providerManifest As DbProviderManifest, commandTree As DbCommandTree) As DbCommandDefinition
            Dim cmd As New NpgsqlCommand()
            For Each p In commandTree.Parameters
                cmd.Parameters.Add(New NpgsqlParameter With {.ParameterName = p.Key})
            Next
            If TypeOf commandTree Is DbQueryCommandTree Then
                cmd.CommandText = Query(DirectCast(commandTree, DbQueryCommandTree).Query, True, cmd)
            ElseIf TypeOf commandTree Is DbInsertCommandTree Then
                Dim insert = DirectCast(commandTree, DbInsertCommandTree)
                Dim clauses = insert.SetClauses.Cast(Of DbSetClause)()
                cmd.CommandText = "INSERT INTO " & Quote(DirectCast(insert.Target.Expression, DbScanExpression).Target.Table) & " AS " & Quote(insert.Target.VariableName) &
                    " (" & String.Join(", ", clauses.Select(Function(c) Quote(DirectCast(c.Property, DbPropertyExpression).Property.Name))) &
                    ") VALUES (" & String.Join(", ", clauses.Select(Function(c) Expr(c.Value, cmd))) & ")"
                If insert.Returning IsNot Nothing Then cmd.CommandText &= " RETURNING " & Row(insert.Returning, True, cmd)
            Else
                ' Update, delete and function command trees throw here, while Npgsql's provider
                ' generates SQL for each of them.
                Throw New NotSupportedException(commandTree.CommandTreeKind.ToString())
            End If
            Return CreateCommandDefinition(cmd)
        End Function

        ' A relational expression as a SELECT; only the outermost one (top) sends geography out as text.
        Private Shared Function Query(e As DbExpression, top As Boolean, cmd As NpgsqlCommand) As String
            Select Case e.ExpressionKind
                Case DbExpressionKind.Project
                    Dim project = DirectCast(e, DbProjectExpression)
                    Return "SELECT " & Row(project.Projection, top, cmd) & From(project.Input, cmd)
                Case DbExpressionKind.Filter
                    Dim filter = DirectCast(e, DbFilterExpression)
                    Return "SELECT " & PassOn(filter.Input, top) & From(filter.Input, cmd) & " WHERE " & Expr(filter.Predicate, cmd)
                Case DbExpressionKind.Sort
                    Dim sort = DirectCast(e, DbSortExpression)
                    Return "SELECT " & PassOn(sort.Input, top) & From(sort.Input, cmd) & " ORDER BY " &
                        String.Join(", ", sort.SortOrder.Select(Function(k) Expr(k.Expression, cmd) & If(k.Ascending, " ASC", " DESC")))
                Case DbExpressionKind.Limit
                    Dim limit = DirectCast(e, DbLimitExpression)
                    Return Query(limit.Argument, top, cmd) & " LIMIT " & Expr(limit.Limit, cmd)
                Case DbExpressionKind.GroupBy
                    Dim group = DirectCast(e, DbGroupByExpression)
                    If group.Keys.Any() OrElse group.Aggregates.Any(Function(a) Not TypeOf a Is DbFunctionAggregate OrElse DirectCast(a, DbFunctionAggregate).Function.FullName <> "Edm.Count") Then
                        Throw New NotSupportedException("GroupBy other than Count")
                    End If
                    Return "SELECT " & Columns(Element(e), Function(p, i) "CAST(COUNT(" & Expr(group.Aggregates(i).Arguments(0), cmd) & ") AS integer)", top) &
                        " FROM " & Source(group.Input.Expression, group.Input.VariableName, cmd)
                Case Else
                    Throw New NotSupportedException(e.ExpressionKind.ToString())
            End Select
        End Function

        Private Shared Function Expr(e As DbExpression, cmd As NpgsqlCommand) As String
            Select Case e.ExpressionKind
                Case DbExpressionKind.Equals
                    Dim comparison = DirectCast(e, DbComparisonExpression)
                    Return "(" & Expr(comparison.Left, cmd) & " = " & Expr(comparison.Right, cmd) & ")"
                Case DbExpressionKind.Property
                    Dim prop = DirectCast(e, DbPropertyExpression)
                    Return Expr(prop.Instance, cmd) & "." & Quote(prop.Property.Name)
                Case DbExpressionKind.VariableReference
                    Return Quote(DirectCast(e, DbVariableReferenceExpression).VariableName)
                Case DbExpressionKind.ParameterReference
                    Return Parameter(DirectCast(e, DbParameterReferenceExpression).ParameterName, e.ResultType)
                Case DbExpressionKind.Constant
                    Dim name = "const" & cmd.Parameters.Count
                    cmd.Parameters.AddWithValue(name, StoreValue(DirectCast(e, DbConstantExpression).Value))
                    Return Parameter(name, e.ResultType)
                Case DbExpressionKind.Function
                    Dim f = DirectCast(e, DbFunctionExpression)
                    If f.Function.FullName <> "Edm.Distance" Then Throw New NotSupportedException(f.Function.FullName)
                    Return "ST_Distance(" & String.Join(", ", f.Arguments.Select(Function(a) Expr(a, cmd))) & ")"
                Case Else
                    Throw New NotSupportedException(e.ExpressionKind.ToString())
            End Select
        End Function

        ' The select list of a row type, each column named as the row names it.
        Private Shared Function Columns(row As EdmType, value As Func(Of EdmProperty, Integer, String), top As Boolean) As String
            Return String.Join(", ", DirectCast(row, StructuralType).Members.OfType(Of EdmProperty)().Select(
                Function(p, i)
                    Dim sql = value(p, i)
                    Return If(top AndAlso IsGeography(p.TypeUsage), "ST_AsText(" & sql & ")", sql) & " AS " & Quote(p.Name)
                End Function))
        End Function

        ' The select list of a row that NewInstance builds.
        Private Shared Function Row(e As DbExpression, top As Boolean, cmd As NpgsqlCommand) As String
            Dim values = DirectCast(e, DbNewInstanceExpression).Arguments
            Return Columns(e.ResultType.EdmType, Function(p, i) Expr(values(i), cmd), top)
        End Function

        Private Shared Function PassOn(input As DbExpressionBinding, top As Boolean) As String
            Return Columns(Element(input.Expression), Function(p, i) Quote(input.VariableName) & "." & Quote(p.Name), top)
        End Function

        Private Shared Function From(input As DbExpressionBinding, cmd As NpgsqlCommand) As String
            Return " FROM " & Source(input.Expression, input.VariableName, cmd)
        End Function

        ' A table, or a nested input as a sub-select, aliased with its binding's variable name.
        Private Shared Function Source(e As DbExpression, name As String, cmd As NpgsqlCommand) As String
            Return If(e.ExpressionKind = DbExpressionKind.Scan, Quote(DirectCast(e, DbScanExpression).Target.Table), "(" & Query(e, False, cmd) & ")") & " AS " & Quote(name)
        End Function

        Private Shared Function ColumnDefinition(p As EdmProperty) As String
            Dim type As String
            Select Case DirectCast(p.TypeUsage.EdmType, PrimitiveType).PrimitiveTypeKind
                Case PrimitiveTypeKind.Int32 : type = If(p.StoreGeneratedPattern = StoreGeneratedPattern.Identity, "serial", "integer")
                Case PrimitiveTypeKind.String : type = "text"
                Case PrimitiveTypeKind.Binary : type = "bytea"
                Case PrimitiveTypeKind.Geography : type = "geography"
                Case Else : Throw New NotSupportedException(p.TypeUsage.ToString())
            End Select
            Return Quote(p.Name) & " " & type & If(p.Nullable, "", " NOT NULL")
        End Function

        Private Shared Function Parameter(name As String, type As TypeUsage) As String
            Return If(IsGeography(type), "ST_GeogFromText(@" & name & ")", "@" & name)
        End Function

        Private Shared Function StoreValue(value As Object) As Object
            Return If(TypeOf value Is DbGeography, DirectCast(value, DbGeography).AsText(), value)
        End Function

        Private Shared Function IsGeography(type As TypeUsage) As Boolean
            Return TypeOf type.EdmType Is PrimitiveType AndAlso DirectCast(type.EdmType, PrimitiveType).PrimitiveTypeKind = PrimitiveTypeKind.Geography
        End Function

        Private Shared Function Element(e As DbExpression) As EdmType
            Return DirectCast(e.ResultType.EdmType, CollectionType).TypeUsage.EdmType
        End Function

        Private Shared Function EntitySets(items As StoreItemCollection) As IEnumerable(Of EntitySet)
            Return items.GetItems(Of EntityContainer)().SelectMany(Function(c) c.BaseEntitySets.OfType(Of EntitySet)())
        End Function

        Private Shared Function Quote(name As String) As String
            Return """" & name & """"
        End Function

        ' Entity Framework hands the connection over closed: open it, and close it again when opened here.
        Private Shared Function Run(Of T)(connection As DbConnection, work As Func(Of DbCommand, T)) As T
            Dim opened = connection.State = ConnectionState.Closed
            If opened Then connection.Open()
            Try
                Using cmd = connection.CreateCommand()
                    Return work(cmd)
                End Using
            Finally
                If opened Then connection.Close()
            End Try
        End Function
    End Class

    ' Geography leaves the outermost select as well-known text (ST_AsText), read back here.
    Friend Class TextSpatialDataReader
        Inherits DbSpatialDataReader

        Private ReadOnly reader As DbDataReader

        Public Sub New(reader As DbDataReader)
            Me.reader = reader
        End Sub

        Public Overrides Function GetGeography(ordinal As Integer) As DbGeography
            Return DbGeography.FromText(reader.GetString(ordinal))
        End Function

        Public Overrides Function GetGeometry(ordinal As Integer) As DbGeometry
            Throw New NotSupportedException("geometry")
        End Function

        Public Overrides Function IsGeographyColumn(ordinal As Integer) As Boolean
            Throw New NotSupportedException("IsGeographyColumn")
        End Function

        Public Overrides Function IsGeometryColumn(ordinal As Integer) As Boolean
            Throw New NotSupportedException("IsGeometryColumn")
        End Function
    End Class
End Namespace
