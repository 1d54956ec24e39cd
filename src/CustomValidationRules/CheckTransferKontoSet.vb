' A validation attribute whose IsValid ignores the value and context and always reports success.
Imports System.ComponentModel.DataAnnotations

Namespace CustomValidationRules
Public NotInheritable Class CheckTransferKontoSet
    Inherits ValidationAttribute
    Protected Overrides Function IsValid(type As Object, validationContext As ValidationContext) As ValidationResult

        Return ValidationResult.Success

    End Function
End Class
End Namespace
