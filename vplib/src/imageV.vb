' Sets up a component through its base constructor only, adding nothing else.
Imports fentanor
Imports fentanor.globals

Public Class imageV : Inherits wc
    Sub New()
        MyBase.New(StringTable.GetString(1354197348), StringTable.GetString(1354208195), String.Empty, True, False)

    End Sub

End Class
