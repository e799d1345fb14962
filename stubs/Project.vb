' Stand-in for the host program opening a project: it reads the project definition (project.xml,
' schema.sql, view.xml, menus.xml) from the project's folder, creates the database from the schema
' when it is new, and loads the tables, raising the project's table-loading events.
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

Namespace Foxtable

    Public Module Project
        ''' <summary>The project's events part.</summary>
        Public EventModule As System.Type

        Public Sub Open(folder As String)
            Forms.Clear()
            Tables.All.Clear()
            DataTables.Loaded.Clear()
            DataTables.Known.Clear()
            NewMainWindow()
            ProjectPath = IO.Path.GetFullPath(folder).TrimEnd("/"c) & "/"
            Dim database = ProjectPath & "Data.db"
            If Not IO.File.Exists(database) Then
                SqliteConnection.CreateFile(database)
                Connections.SetProjectDatabase(database)
                Connections.Execute("", IO.File.ReadAllText(ProjectPath & "schema.sql"), Nothing)
            End If
            Connections.SetProjectDatabase(database)
            Dim definition = XElement.Load(ProjectPath & "project.xml")
            EventModule = Parts.PartModule(definition.@events)
            For Each t In definition.<table>
                Dim columns = Connections.Query("", "SELECT * FROM " & DataTable.Quote(t.@name) & " WHERE 0", Nothing)
                Dim dt As New DataTable(t.@name, columns) With {.Type = t.@kind}
                If t.@part IsNot Nothing Then dt.EventModule = Parts.PartModule(t.@part)
                DataTables.Known(dt.Name) = dt
                Dim loading As Object
                If dt.Type = "Outer" Then
                    loading = New BeforeLoadOuterTableEventArgs With {.DataTableName = dt.Name}
                Else
                    loading = New BeforeLoadInnerTableEventArgs With {.DataTableName = dt.Name}
                End If
                Dim handler = Parts.FindMethod(definition.Attribute("BeforeLoad" & dt.Type & "Table").Value)
                If handler IsNot Nothing Then Parts.Invoke(handler, loading)
                If Not CBool(CallByName(loading, "Cancel", CallType.Get)) Then DataTables.Load(dt.Name)
            Next
            If IO.File.Exists(ProjectPath & "view.xml") Then
                For Each f In XElement.Load(ProjectPath & "view.xml").<form>
                    Forms.Define(f)
                Next
            End If
            If IO.File.Exists(ProjectPath & "menus.xml") Then RibbonMenu.Menus.Build(XElement.Load(ProjectPath & "menus.xml"))
        End Sub
    End Module
End Namespace
