' Stand-in for Xceed.UI (the UIStyle enum of the Xceed WinForms controls).
Namespace Xceed.UI
    Public Enum UIStyle
        ResourceDefined
        WindowsClassic
        System
    End Enum
End Namespace
