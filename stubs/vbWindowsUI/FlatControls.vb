' Stand-ins for the flat controls of vbWindowsUI (outside control library): the standard
' controls they are drawn after, with nothing added.
Public Class FlatComboBox
    Inherits ComboBox
End Class

Public Class FlatCheckBox
    Inherits CheckBox
End Class

Public Class FlatRadioButton
    Inherits RadioButton
End Class
