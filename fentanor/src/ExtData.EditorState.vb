' Holds the shared state of the editor and graph views: the selected file, the application
' directories, the controls being edited, dragged or hovered, and autoscale timing. It has no
' logic of its own.
Partial Public Class ExtData
    Public bigr As Boolean


    Public savealll As Integer
    Public newmem As Boolean

    Public frametriggered As Boolean
    Public changeviewonconnect As Boolean
    Public triggot As Integer


    ''' <summary>
    ''' this is always the expanded name
    '''
    ''' </summary>
    '''
    Public selfile As String

    Public curpos As Point

    Public curxml As String

    ''' <summary>
    ''' Root level of application
    ''' </summary>
    '''
    Public appdir, userdir, visdir, cfgdir, firmdir, datadir, plugindir As String



    Public grlastgraphed, starttime As Date

    Public editing As Boolean

    Public singleshot As Boolean


    Public draw As Boolean

    Public ignoreoffset As Boolean
    Public indrag As wc
    Public autoscaledelay As Double

    Public nextAutoScale As Date
    ''' <summary>
    ''' Define the parent type for grid
    ''' </summary>
    '''
    Public basetype As System.Type
    Public base2type As System.Type

    ''' <summary>
    ''' Declared WithEvents, so any Handles clauses bound to these fields follow the object each
    ''' time the field is reassigned.
    ''' </summary>
    Public WithEvents framegraph As graphV
    Public WithEvents frametrigger As Trigger

    ''' <summary>
    ''' ctrll holds the editable controls, while selctrl, curctrl and hovctrl each point at a single
    ''' control.
    ''' </summary>
    Public ctrll As New List(Of wc)
    Public selctrl As wc, curctrl As wc
    Public copiedctrl As xmlelement2
    Public curmode, hovmode As Integer
    Public hovctrl As wc
    Public imgresize As Rectangle
    Public updatel As New List(Of wc)
    Public greenL, redL As Image

End Class
