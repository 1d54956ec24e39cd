' Stand-in for MahApps.Metro's NumericUpDown: a TextBox that holds a number.
Imports System.Globalization

Namespace MahApps.Metro.Controls

    Public Class NumericUpDown
        Inherits TextBox

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Double?), GetType(NumericUpDown),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged))

        ''' <summary>The number shown; Nothing when the box is empty.</summary>
        Public Property Value As Double?
            Get
                Return CType(GetValue(ValueProperty), Double?)
            End Get
            Set(v As Double?)
                SetValue(ValueProperty, v)
            End Set
        End Property

        ''' <summary>Shows a new value, unless the text already means that value (so typing is not disturbed).</summary>
        Private Shared Sub OnValueChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim box = DirectCast(d, NumericUpDown)
            If Not Nullable.Equals(box.TypedValue(), box.Value) Then box.ShowValue()
        End Sub

        Private Function TypedValue() As Double?
            Dim number As Double
            If Double.TryParse(Text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) Then Return number
            Return Nothing
        End Function

        Private Sub ShowValue()
            Text = If(Value.HasValue, Value.Value.ToString(CultureInfo.CurrentCulture), "")
        End Sub

        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            Dim typed = TypedValue()
            If typed.HasValue OrElse Text.Trim() = "" Then Value = typed
        End Sub

        ''' <summary>Text that is no number is replaced by the value when the box is left.</summary>
        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnLostKeyboardFocus(e)
            ShowValue()
        End Sub

    End Class

End Namespace
