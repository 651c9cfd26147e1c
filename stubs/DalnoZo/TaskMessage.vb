' Replaces the maker's DalnoZo library (not available): TaskMessage, shown here as an ordinary
' message box with the text, caption and icon the editor gives.
Imports System.Windows.Forms

Public NotInheritable Class TaskMessage

    Public Enum TaskMessageIcon
        [Error] = MessageBoxIcon.Error
    End Enum

    Public Enum TaskMessageButtons
        OK = MessageBoxButtons.OK
    End Enum

    Public Shared Function Show(ByVal Owner As IWin32Window, ByVal Icon As TaskMessageIcon, ByVal Buttons As TaskMessageButtons, ByVal Text As String, ByVal Caption As String, ByVal RightAlign As Boolean, ByVal RtlReading As Boolean) As DialogResult
        Return MessageBox.Show(Owner, Text, Caption, CType(Buttons, MessageBoxButtons), CType(Icon, MessageBoxIcon), MessageBoxDefaultButton.Button1, CType(If(RightAlign, MessageBoxOptions.RightAlign, 0) Or If(RtlReading, MessageBoxOptions.RtlReading, 0), MessageBoxOptions))
    End Function
End Class
