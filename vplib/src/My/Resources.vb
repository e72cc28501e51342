Namespace My.Resources

    ''' <summary>
    ''' The string resources the code names. Their text is not in the sources, so each returns its
    ''' own name as a placeholder. The two LED images are the embedded files Red.ico and Green.ico
    ''' (blank placeholders), read as vplib.Red.ico and vplib.Green.ico.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        ''' <summary>
        ''' Like every member here, the value is a fixed literal with no lookup, so the text is the
        ''' same in every culture; changing a caption means editing the literal.
        ''' </summary>
        Friend ReadOnly Property mnuCloseTab() As String
            Get
                Return "mnuCloseTab"
            End Get
        End Property
        ''' <summary>
        ''' The literal has no format placeholders, so String.Format applied to it gives back the
        ''' same text and drops any arguments.
        ''' </summary>
        Friend ReadOnly Property newTabC() As String
            Get
                Return "newTabC"
            End Get
        End Property
        ''' <summary>
        ''' Returns the word timestamp itself, not a formatted time.
        ''' </summary>
        Friend ReadOnly Property timestamp() As String
            Get
                Return "timestamp"
            End Get
        End Property
        Friend ReadOnly Property trigB() As String
            Get
                Return "trigB"
            End Get
        End Property
        Friend ReadOnly Property trigUn() As String
            Get
                Return "trigUn"
            End Get
        End Property
        Friend ReadOnly Property FStr_fwviewer42() As String
            Get
                Return "FStr_fwviewer42"
            End Get
        End Property
        ''' <summary>
        ''' Returns text only; the green LED picture is a separate embedded resource, not this
        ''' string.
        ''' </summary>
        Friend ReadOnly Property FStr_greenLED() As String
            Get
                Return "FStr_greenLED"
            End Get
        End Property
        ''' <summary>
        ''' As with FStr_greenLED, only a string comes back here, never the red image.
        ''' </summary>
        Friend ReadOnly Property FStr_redLED() As String
            Get
                Return "FStr_redLED"
            End Get
        End Property
        Friend ReadOnly Property FStr_tabcontroldesc() As String
            Get
                Return "FStr_tabcontroldesc"
            End Get
        End Property
        ''' <summary>
        ''' The text has no message beyond the identifier, so anything showing it displays just this
        ''' name.
        ''' </summary>
        Friend ReadOnly Property FStr_Fatal_Error_Cannot_initialize_visulink__lateDot() As String
            Get
                Return "FStr_Fatal_Error_Cannot_initialize_visulink__lateDot"
            End Get
        End Property
        Friend ReadOnly Property FStr_Fatal__not_initialization__lateDot() As String
            Get
                Return "FStr_Fatal__not_initialization__lateDot"
            End Get
        End Property
        Friend ReadOnly Property FStr_VIEWStart() As String
            Get
                Return "FStr_VIEWStart"
            End Get
        End Property
        Friend ReadOnly Property FStr_SYNCHRONIZED() As String
            Get
                Return "FStr_SYNCHRONIZED"
            End Get
        End Property
        ''' <summary>
        ''' Friend scope keeps this visible only inside the vplib assembly, so other assemblies
        ''' cannot read it.
        ''' </summary>
        Friend ReadOnly Property FStr_Error_during_scroll__lateDot() As String
            Get
                Return "FStr_Error_during_scroll__lateDot"
            End Get
        End Property
        Friend ReadOnly Property FStr_Error_during_startup__lateDot() As String
            Get
                Return "FStr_Error_during_startup__lateDot"
            End Get
        End Property
        Friend ReadOnly Property FStr_process_key_fail() As String
            Get
                ' The property has no setter, so the value cannot be replaced at run time from
                ' within the assembly.
                Return "FStr_process_key_fail"
            End Get
        End Property
    End Module
End Namespace
