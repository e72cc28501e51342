Imports fentanor
Imports fentanor.globals

''' <summary>
''' Widget palette beside the views. initlib lists the registered widget types (widgetl) with the
''' saved defaults for each type from dfstr.xml under them; a double click adds that widget to the
''' current view. Below it a property grid shows the selected widget (updateProp, read).
''' </summary>
Public Class Widget_Library
    Inherits UserControl

    Private WithEvents tree As New TreeView
    Private pg As New PropertyGrid
    ''' <summary>
    ''' initlib loads this document, which supplies the saved default elements and creates plain
    ''' ones. While it is Nothing, a double click does nothing.
    ''' </summary>
    Private dom As xmldocument2

    Public Sub New()
        Dim sp As New SplitContainer
        sp.Orientation = Orientation.Horizontal
        sp.Dock = DockStyle.Fill
        tree.Dock = DockStyle.Fill
        pg.Dock = DockStyle.Fill
        pg.ToolbarVisible = False
        sp.Panel1.Controls.Add(tree)
        sp.Panel2.Controls.Add(pg)
        Controls.Add(sp)
    End Sub

    Public Sub initlib()
        Dim saved As xmlelement2 = Nothing
        dom = New xmldocument2
        Try
            dom.Loadfile(Globals.pcmb(extd.visdir, "dfstr.xml"))
            saved = CType(dom.GetElementsByTagName("allwidgets").Item(0), xmlelement2)
        Catch ex As Exception
            Tracer(ex.Message)
        End Try
        Dim names As New List(Of String)(widgetl.Keys)
        names.Sort()
        tree.BeginUpdate()
        tree.Nodes.Clear()
        For Each n As String In names
            Dim tn As TreeNode = tree.Nodes.Add(n)
            If saved Is Nothing Then Continue For
            For Each t As Xml.XmlNode In saved.ChildNodes
                ' Each allwidgets child whose nam matches the type adds its element children as
                ' nodes. Each node is tagged with its element for the double click.
                If TypeOf t Is xmlelement2 AndAlso CType(t, xmlelement2).GetAttribute("nam") = n Then
                    For Each x As Xml.XmlNode In t.ChildNodes
                        If TypeOf x Is xmlelement2 Then tn.Nodes.Add(x.Name).Tag = x
                    Next
                End If
            Next
        Next
        tree.EndUpdate()
        updateView()
    End Sub

    Public Sub updateView()
        ' The double click needs gr, so the tree is disabled while gr is Nothing.
        tree.Enabled = gr IsNot Nothing
        updateProp()
    End Sub

    Public Sub updateProp()
        pg.SelectedObject = extd.curctrl
    End Sub

    Public Sub read()
        pg.SelectedObject = extd.curctrl
        ' Refresh redraws the values of the same object when they changed outside the grid.
        pg.Refresh()
    End Sub

    Private Sub tree_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tree.NodeMouseDoubleClick
        If gr Is Nothing Or dom Is Nothing Then Exit Sub
        Try
            Dim x As xmlelement2 = CType(e.Node.Tag, xmlelement2)
            ' A type node has no tag, so an empty element named after the type is created. A
            ' default node passes its saved element instead.
            If x Is Nothing Then x = CType(dom.CreateElement(e.Node.Text), xmlelement2)
            gr.NewXML(x)
            updateProp()
        Catch ex As Exception
            extd.errmsg(ex, "widget library")
        End Try
    End Sub
End Class
