''' <summary>
''' Named constants whose text these sources do not hold. Each is a neutral placeholder whose value
''' is its own name; the real texts are not rebuilt. One section per area.
''' textbox and tabpage would hide the WinForms TextBox/TabPage here, so they are declared only in
''' the widgets that use them (winctrlV, tabPageV).
''' </summary>
Public Module HiddenNames
    ' area: core
    ' area: propscope
    ' area: m1
    Public Class langstr
        Public Const str0 As String = "str0"
        Public Const str4 As String = "str4"
        Public Const str5 As String = "str5"
        Public Const str6 As String = "str6"
        Public Const str7 As String = "str7"
        Public Const str8 As String = "str8"
        Public Const str9 As String = "str9"
        Public Const str10 As String = "str10"
        Public Const str1861 As String = "str1861"
    End Class
    Public Class ab
        Public Const xmlext As String = "xmlext"
        Public Const runnam As String = "runnam"
    End Class
    ' area: widgets
    Public Const avp As String = "avp"
    Public Const switches As String = "switches"
    Public Const tabw10 As String = "tabw10"
    Public Const terminal As String = "terminal"
    Public Const bfont As String = "bfont"
    Public Const e3 As String = "e3"
    Public Const e2L As String = "e2L"
    Public Const etdn As String = "etdn"
    Public Const e5 As String = "e5"
    Public Const e11 As String = "e11"
    Public Const e24 As String = "e24"
    Public Const e25 As String = "e25"
    Public Const e34 As String = "e34"
    Public Const e38 As String = "e38"
    Public Const e0035 As String = "e0035"
    Public Const physx_config As String = "physx_config"
    Public Const physx_panel As String = "physx_panel"
    Public Const physx_group As String = "physx_group"
    Public Const pinstate As String = "pinstate"
    Public Const pinstate_panel As String = "pinstate_panel"
    Public Const OCVname As String = "OCVname"
    Public Const NMcvb As String = "NMcvb"
    Public Const Nwln As String = "Nwln"
    Public Const row As String = "row"
    Public Const col As String = "col"
    Public Const dsotdn As String = "dsotdn"
    Public Class vpc
        Public Const VPnone As String = "VPnone"
        Public Const aftext As String = "aftext"
    End Class
    ' area: comms
End Module
