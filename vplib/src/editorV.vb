' Builds and lays out an editor panel holding one group of controls for each edited channel. Each
' editCh is parsed from a config string. addctrl builds its controls from the XML templates
' gathered by _fromXML, choosing the template whose e11 attribute matches each mode. Those
' controls read and write the channel variable through readV and send. numch is kept equal to
' ch.Count by addch and the removal methods, and it lays the groups out in rows. editList turns
' the whole set into config strings and back.
Option Strict On
Imports System, System.Collections.Generic, System.Drawing, Microsoft.VisualBasic.DateAndTime
Imports fentanor
Imports fentanor.globals

Public Class editorV : Inherits wc
    ''' <summary>
    ''' Template elements from the XML, searched by their e11 attribute.
    ''' </summary>
    Public templates As New List(Of xmlelement2)
    Public ch As New List(Of editCh)
    Public numch As Integer
    Sub New()
        MyBase.New(e3, e2L, etdn, False, False)
        extd.editor = Me
    End Sub
    ''' <summary>
    ''' Removes the editor for channel c when one exists, saving its config string into ecfgs first.
    ''' Otherwise it recreates the editor from that saved string. Either way the panel is laid out
    ''' again.
    ''' </summary>
    Public Sub toggle(ByVal c As Integer)
        For i = 0 To numch - 1
            If ch(i).ext Is extd.ch(c) Then
                extd.ch(c).ecfgs = ch(i).ToString
                rmch(i)
                it(parent.scrR)
                Return
            End If
        Next
        addch(extd.ch(c).ecfgs)
        it(parent.scrR)
    End Sub
    Public Overrides Sub _Paint(ByVal tgfx As System.Drawing.Graphics)
        If gChild IsNot Nothing Then
            For Each i As wc In gChild
                i._Paintimg(tgfx)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves the editor list into extd.cfglist under e3 instead of returning a string.
    ''' </summary>
    Public Overrides Function _tocfg(ByVal name As String) As String
        extd.cfglist(e3) = editList
        Return Nothing
    End Function

    ''' <summary>
    ''' Restores the list from the same entry and redraws the panel.
    ''' </summary>
    Public Overrides Sub _frcfg(ByVal s As Dictionary(Of String, String))
        editList = extd.cfglist(e3)
        _ToScreen(extd.scrr, True)
    End Sub
    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        For Each i As xmlelement2 In elem.ChildNodes
            templates.Add(i)
        Next
        templatexml = elem.InnerXml
    End Sub
    Public Sub rmEdit(ByVal id As Integer)
        ch.RemoveAt(id)
        numch -= 1
    End Sub
    ''' <summary>
    ''' Throws when the name is missing, while lookupint returns -1.
    ''' </summary>
    Public Function lookup(ByVal s As String) As Integer
        For idx = 0 To numch - 1
            If (ch(idx).ext.name = s) Then
                Return idx
            End If
        Next
        Throw New Exception("Editor.lookup(" + s)
    End Function

    ''' <summary>
    ''' Lays out each group's controls, using scrR.X and scrR.Y as a running position between
    ''' _ToScreen calls. At the end scrR goes back to its start point, with a height equal to the
    ''' total used.
    ''' </summary>
    Private Sub it(ByVal a As Rectangle)
        Dim p As Point = scrR.Location
        Dim maxh, tx As Integer
        Dim ix As Integer = scrR.X
        For Each j In ch
            scrR.X = ix
            j.wcl(0)._ToScreen(a, True)
            ' A group with one control puts it on the label's line, 35 px right and 2 px down.
            ' Otherwise the controls start on the next line and wrap.
            If j.wcl.Count = 2 Then
                scrR.Offset(35, 2)
                With j.wcl(1)
                    ._ToScreen(a, False)
                    maxh = .scrR.Height + 2
                End With
            Else
                scrR.Offset(10, j.wcl(0).scrR.Height)

                tx = scrR.X
                maxh = 0
                For i = 1 To j.wcl.Count - 1
                    Dim wtrans As wc = j.wcl(i)
                    wtrans._ToScreen(a, False)
                    ' A control whose right edge passes the panel's right edge moves back to the
                    ' row start and down by the current row height. Its points and rectangle are
                    ' then recalculated.
                    If wtrans.scrR.Right > p.X + scrR.Width Then
                        wtrans.scrR.X = tx
                        wtrans.scrR.Y += maxh
                        scrR.Y += maxh
                        maxh = 0
                        wtrans.dopoints()
                        wtrans._updateRect(a)
                    End If
                    ' The row height becomes the tallest control's height plus 10.
                    If wtrans.scrR.Height > maxh Then
                        maxh = wtrans.scrR.Height + 10
                    End If
                    scrR.X = wtrans.scrR.Right + 5
                Next
            End If
            scrR.Y += maxh
        Next
        scrR.Height = scrR.Y - p.Y
        scrR.Location = p
    End Sub
    Public Function lookupint(ByVal s As String) As Integer
        For idx = 0 To ch.Count - 1
            If (ch(idx).ext.name = s) Then
                Return idx
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Getting builds each entry's config string. Setting deletes every child control and rebuilds
    ''' from the strings. i is declared outside the loop so the error reports the entry that failed.
    ''' </summary>
    Public Property editList() As List(Of String)
        Get
            Dim res As New List(Of String)
            For Each j As editCh In Me.ch
                res.Add(j.ToString())
            Next
            Return res
        End Get
        Set(ByVal value As List(Of String))

            Dim i As String = String.Empty
            Try
                If gChild IsNot Nothing Then
                    For Each j As wc In gChild
                        j._del()
                    Next
                End If
                numch = 0
                ch.Clear()
                gChild = New List(Of wc)
                For Each i In value
                    addch(i)
                Next
            Catch e As Exception
                Throw New vpcfgex(e0035, e3, i, e)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Removes every control of entry n from its parent and deletes it. Errors are ignored, and
    ''' numch only drops when everything succeeds.
    ''' </summary>
    Public Sub rmch(ByVal n As Integer)
        Try
            Dim m = ch(n)
            For Each i In m.wcl
                i.parent.gChild.Remove(i)
                i._del()
            Next
            m = Nothing
            ch.RemoveAt(n)
            numch -= 1
        Catch
        End Try
    End Sub
    Public Sub addch(ByVal item As String)
        Dim d As New editCh
        d.parse(item)
        ' An existing editor for the same channel is removed first, so each channel has at most
        ' one.
        For i = 0 To numch - 1
            If ch(i).ext.name = d.ext.name Then
                rmch(i)
                Exit For
            End If
        Next
        addctrl(d, e5)
        With d.wcl(0)
            .name = e24 + CStr(extd.ch.IndexOf(d.ext)) + e38
            Dim fs As Drawing.SizeF = globalgfx.MeasureString(.name, .fontr)
            .relR.Width = CInt(fs.Width)
            .relR.Height = CInt(fs.Height)
        End With
        ch.Add(d)
        numch += 1
        ' With no modes given, the first template's mode is used.
        If UBound(d.mode) = -1 Then
            d.mode = New String() {templates(0).GetAttribute(e11)}
        End If
        ' wcl(0) is the name label, so mode k's control is wcl(k + 1).
        Dim n As Integer = 1
        For Each m In d.mode
            addctrl(d, m)
            If m = e5 Then
                If d.vch IsNot Nothing Then
                    d.wcl(n).name = e24 + CStr(extd.ch.IndexOf(d.vch)) + e34
                Else
                    d.wcl(n).name = e24 + CStr(extd.ch.IndexOf(d.ext)) + e34
                End If
            End If
            n += 1
        Next
    End Sub
    ''' <summary>
    ''' Creates the control from the first template whose e11 attribute equals m. It takes the
    ''' channel's range, with 0 to 100 used for NaN limits, and its label. It is then bound to the
    ''' channel variable, or to vch when that is set. Throws when no template matches.
    ''' </summary>
    Public Sub addctrl(ByVal c As editCh, ByVal m As String)

        For Each i In templates
            If i.GetAttribute(e11) = m Then
                Dim newi As wc = newvisc(Me, i.Name)
                newi.fromXML(i, Nothing, Nothing, True)
                If c Is Nothing Then
                    If m = e25 Then
                        newi.name = newi.labelstr
                    End If
                    Return
                End If
                newi.maxV = If(Double.IsNaN(c.ext.maxv), 100, c.ext.maxv)
                newi.minV = If(Double.IsNaN(c.ext.minv), 0, c.ext.minv)
                If c.labelstr IsNot Nothing Then
                    newi.labelstr = c.labelstr
                    newi.parselabel(0)
                End If
                newi.name = String.Empty
                newi.varname = c.ext.name
                newi.getFunc = AddressOf readV
                newi.setFunc = AddressOf send
                newi.varp = extd.lookupInt(newi.varname)
                If c.vch Is Nothing Then
                    newi.vvarp = newi.varp
                Else
                    newi.vvarp = extd.lookupInt(c.vch.name)
                End If
                c.wcl.Add(newi)
                Return
            End If
        Next
        Throw New Exception("Template " + m)
    End Sub
End Class
