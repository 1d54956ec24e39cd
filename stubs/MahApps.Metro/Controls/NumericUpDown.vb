' Stand-in for MahApps.Metro's NumericUpDown: a TextBox that holds a number; the Up/Down keys and the mouse wheel step it.
Imports System.Globalization

Namespace MahApps.Metro.Controls

    Public Class NumericUpDown
        Inherits TextBox

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Double?), GetType(NumericUpDown),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnValueChanged, AddressOf CoerceToRange))
        Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register("Minimum", GetType(Double), GetType(NumericUpDown), New PropertyMetadata(Double.MinValue))
        Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(Double), GetType(NumericUpDown), New PropertyMetadata(Double.MaxValue))
        Public Shared ReadOnly IntervalProperty As DependencyProperty = DependencyProperty.Register("Interval", GetType(Double), GetType(NumericUpDown), New PropertyMetadata(1.0))

        ''' <summary>The number shown; Nothing when the box is empty.</summary>
        Public Property Value As Double?
            Get
                Return CType(GetValue(ValueProperty), Double?)
            End Get
            Set(v As Double?)
                SetValue(ValueProperty, v)
            End Set
        End Property

        Public Property Minimum As Double
            Get
                Return CDbl(GetValue(MinimumProperty))
            End Get
            Set(v As Double)
                SetValue(MinimumProperty, v)
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return CDbl(GetValue(MaximumProperty))
            End Get
            Set(v As Double)
                SetValue(MaximumProperty, v)
            End Set
        End Property

        ''' <summary>The step of one key press or wheel notch.</summary>
        Public Property Interval As Double
            Get
                Return CDbl(GetValue(IntervalProperty))
            End Get
            Set(v As Double)
                SetValue(IntervalProperty, v)
            End Set
        End Property

        Private Shared Function CoerceToRange(d As DependencyObject, baseValue As Object) As Object
            Dim box = DirectCast(d, NumericUpDown)
            Dim v = CType(baseValue, Double?)
            If Not v.HasValue Then Return v
            Return CType(Math.Max(box.Minimum, Math.Min(box.Maximum, v.Value)), Double?)
        End Function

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

        ''' <summary>Text that is no number (or out of range) is replaced by the value when the box is left.</summary>
        Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnLostKeyboardFocus(e)
            ShowValue()
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            If e.Key = Key.Up Then
                StepBy(Interval)
                e.Handled = True
            ElseIf e.Key = Key.Down Then
                StepBy(-Interval)
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
            MyBase.OnMouseWheel(e)
            If IsKeyboardFocusWithin AndAlso e.Delta <> 0 Then
                StepBy(If(e.Delta > 0, Interval, -Interval))
                e.Handled = True
            End If
        End Sub

        Private Sub StepBy(delta As Double)
            Value = If(Value, 0.0) + delta
            CaretIndex = Text.Length
        End Sub

    End Class

End Namespace
