' Chooses a DataTemplate for a searchitem_v01 from its entity_str, and when the container is a
' ContentPresenter, watches the item so a later entity_str change makes the presenter choose
' again.
Imports System.Windows

Namespace HHHB3.Selectors
Public Class search_templateselector_comparer
    Inherits Controls.DataTemplateSelector

    Private m_comparervalue As DataTemplate
    Private m_comparerstrdate As DataTemplate

    Public Property ComparerValue As DataTemplate
        Get
            Return m_comparervalue
        End Get
        Set(value As DataTemplate)
            m_comparervalue = value
        End Set
    End Property

    Public Property ComparerStrDate As DataTemplate
        Get
            Return m_comparerstrdate
        End Get
        Set(value As DataTemplate)
            m_comparerstrdate = value
        End Set
    End Property

     Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
            Dim searchitem1 = TryCast(item, searchitem_v01)
            If searchitem1 IsNot Nothing
                ' A cell keeps the template chosen here, so a change of the field has it chosen anew.
                Dim presenter = TryCast(container, ContentPresenter)
                If presenter IsNot Nothing Then
                    ' Declared before assignment so the lambda can remove itself; it is removed on
                    ' the first entity_str change.
                    Dim handler As ComponentModel.PropertyChangedEventHandler = Nothing
                    handler = Sub(s, e)
                                  If e.PropertyName <> "entity_str" Then Exit Sub
                                  RemoveHandler searchitem1.PropertyChanged, handler
                                  ' Clearing first makes the reassignment a real change, since
                                  ' setting the same selector again would not trigger reselection.
                                  presenter.ContentTemplateSelector = Nothing
                                  presenter.ContentTemplateSelector = Me
                              End Sub
                    AddHandler searchitem1.PropertyChanged, handler
                End If
                Select Case searchitem1.entity_str
                Case "date"
                    Return ComparerStrDate
                Case "value"
                    Return ComparerValue
                ' Any other entity_str, including Nothing, falls back to the date template; "text"
                ' gets ComparerStrDate.
                Case Else
                    Return ComparerStrDate
                End Select

            Else
                ' Items that are not searchitem_v01 get no template from this selector.
                Return Nothing
            End If
    End Function

End Class
End Namespace
