' Stand-in for the maker's Galnelia.ControlsNet library, which can't be had: the styled controls
' that the forms place, here plain subclasses of the Windows Forms controls.
Namespace Galnelia.ControlsNet

    Public Class secBOTAO
        Inherits Button
    End Class

    Public Class secFLATBOTAO
        Inherits Button
    End Class

    Public Class secPANEL
        Inherits Panel
    End Class

    Public Class secTEXT
        Inherits TextBox
    End Class

    Public Class secCOMBOBOX
        Inherits ComboBox
    End Class

End Namespace
