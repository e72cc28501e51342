' Draws a label from its name: plain text is drawn as it is, or, after a leading #, a channel's
' name or current value is shown. A leading ## escapes a literal #. When the label is loaded from
' XML without a size, the size is measured from the name.
Imports System.Drawing
Imports fentaNor
Imports fentanor.extch
Imports fentanor.globals

Public Class labelV : Inherits wc
    Sub New()
        MyBase.New(StringTable.GetString(1354208175), StringTable.GetString(1354202245), StringTable.GetString(1354202257), False, False)
    End Sub

#Region "read name and write size"
    Public Overrides Sub _fromXML(ByVal elem As fentanor.xmlelement2)
        MyBase._fromXML(elem)

        ' Only an empty size is filled in, so a size given in the XML is kept.
        If relR.Size.IsEmpty Then
            Dim textSize As SizeF = globalgfx.MeasureString(name, fontr)
            relR.Width = CInt(textSize.Width)
            relR.Height = CInt(textSize.Height)
        End If
    End Sub

#End Region

#Region "draw"
    Public Overrides Sub _Paint(ByVal tgfx As Drawing.Graphics)
        If name Is Nothing Then Exit Sub
        If name = String.Empty Then Exit Sub
        ' check for variabili
        If name(0) = "#"c Then
            If name(1) = "#"c Then
                tgfx.DrawString(name.Substring(1), fontP, br, scrR.X, scrR.Y, align)
            Else
                Dim chIndex As Integer = vali(name.Substring(1))
                ' Indices at or past extd.numCh draw nothing.
                If chIndex >= extd.numCh Then Exit Sub
                Dim ch As extch = extd.ch(chIndex)

                Dim d As String
                ' One character after the index is skipped, so the selector starts at 3 for #3x...
                ' and at 4 for #12x....
                If chIndex > 9 Then d = name.Substring(4) Else d = name.Substring(3)

                Dim ds As String

                ' Unknown selectors are drawn as their own text.
                Select Case d
                    Case StringTable.GetString(1354208187)
                        ds = ch.name
                        If ch.unit > String.Empty Then ds &= String.Format(StringTable.GetString(1354208074), ch.unit)
                    Case StringTable.GetString(1354208070)
                        ds = ch.tostr(extd.getVal(ch))
                    Case Else
                        ds = d

                End Select

                tgfx.DrawString(ds, fontP, br, scrR.X, scrR.Y, align)

            End If
        Else
            tgfx.DrawString(name, fontP, br, scrR.X, scrR.Y, align)
        End If
    End Sub
#End Region


End Class
