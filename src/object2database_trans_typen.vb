' Runs DataAnnotations validation on a model and returns the failures it collected. Any exception
' is logged, and the results gathered before the exception are still returned.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations

Public Class model_validation(Of t As model_base)
    Public Function Validate(entity As t) As IEnumerable(Of ValidationResult)
        Dim validationResults As List(Of ValidationResult) = New List(Of ValidationResult)()
        Dim context As ValidationContext = New ValidationContext(entity, Nothing, Nothing)
        Try
            ' With validateAllProperties set to False, only Required property attributes and
            ' type-level rules are checked, not Range.
            Validator.TryValidateObject(entity, context, validationResults, False)
        Catch e As Exception
            cls_logger.v_logger.Error($"model_vaidation: FEHLER Validate: {e.ToString}")
        End Try

        Return validationResults
    End Function


End Class
