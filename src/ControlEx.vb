''' <summary>
''' The form's own button, label and check box types, as placed by frmMainC.Designer.vb.
''' </summary>
Public Class ButtonEx
    Inherits Button
End Class

Public Class LabelEx
    Inherits Label
End Class

Public Class CheckBoxEx
    Inherits CheckBox
End Class
