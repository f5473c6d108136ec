' Replacement for the VB6 compatibility runtime (VBLibrary): the VB6 constant enumerations that the
' forms and modules use. Only the members the program names are declared; the values are VB6's.

Namespace VBLibrary.VBRUN

    ''' <summary>VB6 MousePointer values (Form.MousePointer, Screen.MousePointer).</summary>
    Public Enum MousePointerConstants
        vbDefault = 0
        vbHourglass = 11
    End Enum

    ''' <summary>VB6 Align values of a PictureBox (docking to an edge of the form).</summary>
    Public Enum AlignConstants
        vbAlignTop = 1
    End Enum

    ''' <summary>VB6 Alignment values of a Label.</summary>
    Public Enum AlignmentConstants
        vbRightJustify = 1
    End Enum

    ''' <summary>VB6 Style values of a ComboBox.</summary>
    Public Enum ComboBoxConstants
        vbComboDropdownList = 2
    End Enum

    ''' <summary>VB6 BorderStyle values of a Form.</summary>
    Public Enum FormBorderStyleConstants
        vbFixedSingle = 1
    End Enum

    ''' <summary>
    ''' Flags of the VB6 Line method (B for a box, F for a filled box). The code only passes 0, a
    ''' plain line.
    ''' </summary>
    Public Enum GraphicsOptions
        None = 0
    End Enum

    ''' <summary>VB6 ScrollBars values of a TextBox (the same numbers as WinForms' ScrollBars).</summary>
    Public Enum ScrollBarConstants
        vbVertical = 2
    End Enum

    ''' <summary>VB6 StartUpPosition values of a Form.</summary>
    Public Enum StartUpPositionConstants
        vbStartUpManual = 0
    End Enum

End Namespace

Namespace VBLibrary.MSFlexGridLib

    ''' <summary>MSFlexGrid cell alignment values.</summary>
    Public Enum AlignmentSettings
        flexAlignLeftBottom = 2
    End Enum

    ''' <summary>MSFlexGrid HighLight values.</summary>
    Public Enum HighLightSettings
        flexHighlightNever = 0
    End Enum

    ''' <summary>MSFlexGrid SelectionMode values.</summary>
    Public Enum SelectionModeSettings
        flexSelectionByRow = 1
    End Enum

End Namespace

Namespace VBLibrary

    ''' <summary>
    ''' BorderStyle of a PictureBox. The designer assigns these to the WinForms BorderStyle
    ''' property, so the numbers are WinForms' (None 0, FixedSingle 1, Fixed3D 2).
    ''' </summary>
    Public Enum VB6BorderStyleConstants
        None = 0
        FixedSingle = 1
        vb6FixedSingle = 1
        vb6Fixed3D = 2
    End Enum

    ''' <summary>VB6 BackStyle of a Label: 0 is transparent.</summary>
    Public Enum VB6BackStyleConstants
        Transparent = 0
        vb6Transparent = 0
        vb6BKGTransparent = 0
    End Enum

    ''' <summary>VB6 Appearance: 0 is flat.</summary>
    Public Enum VB6AppearanceConstants
        vb6Flat = 0
    End Enum

End Namespace
