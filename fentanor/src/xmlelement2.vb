Imports System.Xml
Imports System.IO

''' <summary>
''' An element that keeps the line of the view file it was read from.
''' </summary>
Public Class xmlelement2
    Inherits XmlElement
    Public line As Integer
    Public Sub New(ByVal prefix As String, ByVal localName As String, ByVal nsURI As String, ByVal doc As XmlDocument)
        MyBase.New(prefix, localName, nsURI, doc)
    End Sub
End Class

''' <summary>
''' A document whose elements are xmlelement2, with their source lines; comments and white space
''' are dropped so that ChildNodes holds elements only.
''' </summary>
Public Class xmldocument2
    Inherits XmlDocument
    Private rd As XmlReader
    Public Overrides Function CreateElement(ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String) As XmlElement
        Dim e As New xmlelement2(prefix, localName, namespaceURI, Me)
        Dim li As IXmlLineInfo = TryCast(rd, IXmlLineInfo)
        If li IsNot Nothing Then e.line = li.LineNumber
        Return e
    End Function
    Public Sub Loadstream(ByVal sr As StreamReader)
        Dim st As New XmlReaderSettings
        st.IgnoreComments = True
        st.IgnoreWhitespace = True
        st.IgnoreProcessingInstructions = True
        rd = XmlReader.Create(sr, st)
        Try
            Load(rd)
        Finally
            rd.Close()
            rd = Nothing
            sr.Close()
        End Try
    End Sub
    Public Sub Loadfile(ByVal fname As String)
        Loadstream(New StreamReader(fname, System.Text.Encoding.UTF8))
    End Sub
End Class
