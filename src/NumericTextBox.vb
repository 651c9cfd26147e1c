' A text box that accepts numbers limited to the range of a chosen numeric type and keeps the last
' accepted number in LastValid. KeyPress rejects keys that cannot appear in a number, but the full
' check runs only when focus leaves. At that point TryParse rounds and clamps the text, and
' because Text is passed ByRef, Visual Basic writes the result back into it. Value reads
' LastValid, so an edit in progress is not seen until focus leaves.
Partial Friend Class NumericTextBox

    Dim LastValid As Double

    Public Enum Types
        [UInt32]
        [UInt16]
        [Int32]
        [Int16]
        [Byte]
        [Single]
        [Double]
    End Enum

    Dim StoredType As Types = Types.UInt32

    Public Sub New()
        InitializeComponent()
        ' The initial Text is converted to Double implicitly, so it must hold a number when the
        ' constructor runs.
        LastValid = Text
    End Sub

    Public Property Type() As Types
        Get
            Return StoredType
        End Get
        Set(ByVal value As Types)
            ' The current value is not checked again here; the new range applies at the next
            ' parse.
            StoredType = value
        End Set
    End Property

    Public ReadOnly Property MinValue() As Double
        Get
            If Type = Types.Byte Then
                Return Byte.MinValue
            ElseIf Type = Types.Double Then
                ' Double.MinValue and Single.MinValue are the most negative values, not the
                ' smallest positive ones.
                Return Double.MinValue
            ElseIf Type = Types.Int16 Then
                Return Int16.MinValue
            ElseIf Type = Types.Int32 Then
                Return Int32.MinValue
            ElseIf Type = Types.Single Then
                Return Single.MinValue
            ElseIf Type = Types.UInt16 Then
                Return UInt16.MinValue
            ElseIf Type = Types.UInt32 Then
                Return UInt32.MinValue
            End If

            Return 0
        End Get
    End Property

    Public ReadOnly Property MaxValue() As Double
        Get
            If Type = Types.Byte Then
                Return Byte.MaxValue
            ElseIf Type = Types.Double Then
                Return Double.MaxValue
            ElseIf Type = Types.Int16 Then
                Return Int16.MaxValue
            ElseIf Type = Types.Int32 Then
                Return Int32.MaxValue
            ElseIf Type = Types.Single Then
                Return Single.MaxValue
            ElseIf Type = Types.UInt16 Then
                Return UInt16.MaxValue
            ElseIf Type = Types.UInt32 Then
                Return UInt32.MaxValue
            End If

            Return 0
        End Get
    End Property

    Public Function TryParse(ByVal S As String, ByRef Result As Object) As Boolean
        If IsNumeric(S) = False Then Return False

        ' CDbl reads S in the current culture, as IsNumeric did, so group separators and a
        ' decimal comma keep their meaning.
        Dim Value As Double = CDbl(S)

        If Type <> Types.Double AndAlso Type <> Types.Single Then
            ' Integer types use Math.Round's default rounding to even, so 2.5 gives 2 and 3.5
            ' gives 4.
            Value = Math.Round(Val(Value))
        End If
        Dim MinimumValue As Double = MinValue
        Dim MaximumValue As Double = MaxValue

        ' Out-of-range input is clamped rather than rejected: for Byte, 300 becomes 255 and -4
        ' becomes 0.
        Value = Math.Max(Value, MinimumValue)
        Value = Math.Min(Value, MaximumValue)

        Result = Value
        Return True
    End Function

    Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Event ValueChanged As ValueChangedEventHandler

    Private Sub NumericTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If Char.IsControl(e.KeyChar) = False AndAlso Char.IsNumber(e.KeyChar) = False Then
            ' Separators, exponent letters and signs are let through because they can appear in
            ' valid numbers; their placement is checked only by TryParse.
            If e.KeyChar <> "," AndAlso e.KeyChar <> "." AndAlso e.KeyChar <> "E" AndAlso e.KeyChar <> "e" AndAlso e.KeyChar <> "-" AndAlso e.KeyChar <> "+" Then
                e.Handled = True
                Beep()
            End If
        End If
    End Sub

    Public Property Value() As Double
        Get
            Return LastValid
        End Get
        Set(ByVal value As Double)
            ' The Double is turned into a string for parsing, and the clamped result is written
            ' back to Text; ValueChanged is not raised here.
            If TryParse(value, Text) Then
                LastValid = Text
            End If
        End Set
    End Property

    Private Sub NumericTextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
        If TryParse(Text, Text) Then
            LastValid = Text
            ' This is raised on every successful parse, even when the value has not changed.
            RaiseEvent ValueChanged(Me, New EventArgs)
        Else
            Text = LastValid
        End If
    End Sub
End Class
