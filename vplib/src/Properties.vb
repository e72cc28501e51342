Imports System.Data
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports fentanor.globals
Partial Public Class Properties
    Public l As New DataTable
    Public nam, types As String
    ''' <summary>
    ''' Raised after a value changes, passing the whole sheet so a handler can read cfg.
    ''' </summary>
    Event save(ByVal p As Properties)
    Sub New()
        InitializeComponent()
        ' Column order fixes the indexes used everywhere below: 0 is Path, 1 is Value, 2 is Type.
        Me.l.Columns.Add("Path")
        Me.l.Columns.Add("Value")
        Me.l.Columns.Add("Type")
    End Sub
    ''' <summary>
    ''' The grid is unbound here and rebound only by done, once rows have been refilled.
    ''' </summary>
    Sub clear()
        Me.dg.DataSource = Nothing
        Me.l.Clear()
    End Sub
    ''' <summary>
    ''' Upserts by path. The first row whose Path equals n gets its Value replaced and keeps its old
    ''' Type. Otherwise a new row is appended. For example, addnv("a","1","bool") then
    ''' addnv("a","2","font") leaves one row: a, 2, bool.
    ''' </summary>
    Sub addnv(ByVal n As String, ByVal v As String, Optional ByVal t As String = Nothing)
        Dim x As Integer
        For x = 0 To Me.l.Rows.Count - 1
            If Me.l.Rows.Item(x).Item(0).ToString = n Then
                Me.l.Rows.Item(x).Item(1) = v
                Return
            End If
        Next
        Me.l.Rows.Add(n, v, t)
    End Sub
    ''' <summary>
    ''' Call after rows are added. Path and Type become read-only, so only Value is editable in the
    ''' grid.
    ''' </summary>
    Sub done()
        Tracer("Property Sheet Dg done " + Me.l.Rows.Count.ToString, 0)
        Me.dg.DataSource = Me.l
        Tracer("Property Sheet dg columncount " + Me.dg.ColumnCount.ToString, 0)
        Me.dg.Columns.Item(0).ReadOnly = True
        Me.dg.Columns.Item(2).ReadOnly = True
        Dim headerCell(1) As DataGridViewColumnHeaderCell

        For i As Integer = 0 To 1
            headerCell(i) = New DataGridViewColumnHeaderCell
        Next
        headerCell(0).Value = "Path"
        headerCell(1).Value = "Value"
        Me.dg.Columns(0).HeaderCell = headerCell(0)
        Me.dg.Columns(1).HeaderCell = headerCell(1)
    End Sub
    Private Sub dg_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dg.CellBeginEdit
        Try
            Dim x As Integer
            Dim v, t As String
            x = dg.CurrentCell.RowIndex()
            ' The grid may be sorted, so the row comes from the grid row's bound item.
            Dim r As DataRow = CType(dg.Rows(x).DataBoundItem, DataRowView).Row

            With r
                v = .Item(1).ToString
                t = .Item(2).ToString
            End With

            ' Each edit start toggles a bool. "true" or empty becomes "false", and any other text
            ' becomes "true", so "false" becomes "true".
            If t = "bool" Then
                If v = "true" Or v = String.Empty Then
                    v = "false"
                Else
                    v = "true"
                End If
            ElseIf t = "font" Then
                v = font2str(getfont(str2font(v)))
            ElseIf t = "color" Then
                v = conv.color2str(getcolor(conv.str2color(v)))
            ElseIf t = "file" Then
                v = gettypew(Me.dg(1, x).Value.ToString)
            ElseIf t = "filename" Then
                v = getFile(extd.visdir, v, "filename", True)
            Else
                ' Other types fall through to the grid's normal text edit. CellValueChanged then
                ' raises save.
                Return
            End If
            ' The row comes from the bound item, so a sorted grid still updates the right row.
            r.Item(1) = v
            Try
                RaiseEvent save(Me)
            Catch ex As Exception
                extd.errmsg(ex, "Error")
            End Try
        Catch
        End Try
    End Sub
    Private Sub dg_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg.CellValueChanged
        Try
            RaiseEvent save(Me)
        Catch ex As Exception
            extd.errmsg(ex, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Returns one "Path:: Value" line per row with a non-empty Value. The &gt; String.Empty
    ''' compare skips empty strings. For example, row (size, 4) gives "size:: 4".
    ''' </summary>
    Public Property cfg() As List(Of String)
        Get
            Dim r As New List(Of String)
            Dim x As Integer
            For x = 0 To Me.l.Rows.Count - 1
                If Me.l.Rows.Item(x).Item(1).ToString > String.Empty Then
                    r.Add(String.Format("{0}:: {1}", _
                            Me.l.Rows.Item(x).Item(0).ToString, _
                            Me.l.Rows.Item(x).Item(1).ToString))
                End If
            Next
            Return r
        End Get
        Set(ByVal value As List(Of String))
            Dim lineValue As String = Nothing
            ' types is a comma-separated list of name or name=type entries. A name with no "="
            ' gets an empty type.
            For Each t As String In Me.types.Split(",")
                Dim nameType() As String = t.Split("=")
                Dim found As String = String.Empty
                ' Every line is scanned, so the last line matching the name wins. A name with no
                ' match gets an empty value.
                For Each s As String In value
                    Dim lineName As String = parsenamevalue(s, lineValue)
                    If (lineName = nameType(0)) Then
                        found = lineValue
                    End If
                Next
                ' addnv keeps an existing row's type, so a type from types only applies to paths
                ' not already in the table.
                addnv(nameType(0), found, If(UBound(nameType) = 0, String.Empty, nameType(1)))
            Next
        End Set
    End Property
    ''' <summary>
    ''' Handling DataError keeps the grid from showing its default error dialog for bad cell values.
    ''' </summary>
    Private Sub dg_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dg.DataError

    End Sub
End Class
''' <summary>
''' Builds an OpenCV IplImage header over a managed buffer: 240x200 pixels, 8-bit depth, 3 channels,
''' 720 bytes per row.
''' </summary>
Public Class propImage
    Dim ii As IplImage
    Dim g, gp As GCHandle
    ''' <summary>
    ''' VB sizes arrays by upper bound, so this holds 144001 bytes, one more than imageSize.
    ''' </summary>
    Public id(240 * 200 * 3) As Byte
    Sub New()
        ' Pinning keeps the buffer at a fixed address, which imagedata and imageDataOrigin hold as
        ' raw pointers.
        gp = GCHandle.Alloc(Me.id, GCHandleType.Pinned)
        With Me.ii
            .align = 4
            .channelSeq = 1
            .colorModel = 1
            .depth = 8
            .height = 200
            .imagedata = gp.AddrOfPinnedObject
            .imageDataOrigin = gp.AddrOfPinnedObject
            .imageSize = 240 * 200 * 3
            .nChannels = 3
            .nSize = 112
            .width = 240
            .widthStep = 240 * 3
        End With

        ' Pinned only after all fields are set, since intptr hands out this address.
        g = GCHandle.Alloc(Me.ii, GCHandleType.Pinned)
    End Sub
    Function intptr() As IntPtr
        Return g.AddrOfPinnedObject
    End Function
    ''' <summary>
    ''' Both handles must be freed exactly once. intptr must not be called after this.
    ''' </summary>
    Sub free()
        g.Free()
        gp.Free()
    End Sub
End Class
