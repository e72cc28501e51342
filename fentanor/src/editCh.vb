''' <summary>
''' Holds the edit settings for one channel: parse binds the named extch and applies each key, and
''' ToString writes the settings back in the same name(key=value) form. Min, max, default and sync
''' are stored on the bound extch rather than here, so they change that channel object. Any failure
''' while parsing is rethrown with the key that was being read.
''' </summary>
Public Class editCh
    Public wcl As New List(Of wc)
    Public enum modee
        textbox
        scroller
        checkbox
        picker
    End Enum
    Public mode() As String = emptystringarray
    Public labelstr As String
    Public hastext As Boolean
    Public vch As extch
    Public ext As extch
    Public Overrides Function ToString() As String
        Dim lst As List(Of String)

        lst = New List(Of String)
        If mode.Length > 1 Then
            lst.Add(String.Format("mode=[{0}]", Join(mode, ",")))
        ElseIf mode.Length = 1 Then
            lst.Add(String.Format("mode={0}", mode(0)))
        End If
        If vch IsNot Nothing Then lst.Add(String.Format("view={0}", vch.name))
        ' setVal 1 marks a default and 2 a sync value; both are written with one decimal in
        ' invariant culture, so 2 becomes default=2.0.
        If ext.setVal = 1 Then lst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "default={0:f1}", ext.defaultValue))
        If ext.setVal = 2 Then lst.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "sync={0:f1}", ext.editValue))
        If labelstr IsNot Nothing AndAlso labelstr > "" Then
            lst.Add(String.Format("label=[{0}]", labelstr))
        End If
        Return String.Format("{0}({1})", ext.name, Join(lst.ToArray, ","))
    End Function

    Public Sub parse(ByVal value As String)
        Dim section As String = "syntax"
        Try
            Dim name As String = ""
            Dim dic As Dictionary(Of String, String)
            dic = parsenamedetail(value, name)
            ' Bound before the Nothing check, so a bare name with no properties still sets ext.
            ext = extd.lookup(name, True)
            If dic Is Nothing Then Exit Sub
            For Each kvp As KeyValuePair(Of String, String) In dic
                section = kvp.Key
                Select Case kvp.Key
                    Case "view"
                        vch = extd.lookup(kvp.Value, True)
                    Case "mode"
                        mode = unparens(kvp.Value)
                    Case "min"
                        ext.minv = Val(kvp.Value)
                    Case "max"
                        ext.maxv = Val(kvp.Value)
                    Case "default"
                        ext.setVal = 1
                        ' A default sets both the working and the default value, while sync below
                        ' sets only the working value.
                        ext.editValue = Val(kvp.Value)
                        ext.defaultValue = ext.editValue
                    Case "sync"
                        ext.setVal = 2
                        ext.editValue = Val(kvp.Value)
                    Case "label"
                        labelstr = kvp.Value
                        ' A bracketed label such as [Gain] loses its first and last characters,
                        ' giving Gain; an empty label makes the index throw, which is reported as
                        ' a label problem.
                        If labelstr(0) = "[" Then
                            labelstr = labelstr.Substring(1, len(labelstr) - 2)
                        End If
                    Case Else
                        Throw New Exception("Bad property")
                End Select
            Next
        Catch ex As Exception
            Throw New Exception("Problem with: " + section, ex)
        End Try
    End Sub
End Class
