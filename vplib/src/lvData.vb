''' <summary>
''' Holds a picture, name, description and file name set at construction, and exposes the first
''' three through read-only properties; the public fields can still be changed directly, and the
''' file name has no property.
''' </summary>
Public Class lvData
    Public picI As Image, names As String, descs As String, fname As String

    Sub New(ByVal pic As Image, ByVal itemName As String, ByVal desc As String, ByVal file As String)
        picI = pic
        names = itemName
        descs = desc
        fname = file
    End Sub

    Public ReadOnly Property Image() As Image
        Get
            Return picI
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return names
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return descs
        End Get
    End Property
End Class
