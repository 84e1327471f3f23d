Imports System.Runtime.CompilerServices

Namespace MyExtensionsTools

    Public Module ExtenNum

        ''' <summary>
        ''' The text as a whole number, or 0 when it is not one.
        ''' </summary>
        <Extension()>
        Public Function ToMyInteger(ByVal parValue As String) As Integer
            Dim intValue As Integer
            If Integer.TryParse(parValue, intValue) Then Return intValue
            Return 0
        End Function

        ''' <summary>
        ''' The number with thousands separators ("1234567.5" gives "1,234,567.5"); text that is not a number stays.
        ''' </summary>
        <Extension()>
        Public Function ToMyNumberFormat(ByVal parValue As String) As String
            Dim decValue As Decimal
            If Decimal.TryParse(parValue, decValue) Then Return decValue.ToString("#,0.##########")
            Return parValue
        End Function

        ''' <summary>
        ''' The number without its thousands separators.
        ''' </summary>
        <Extension()>
        Public Function ToMyNumberNonFormat(ByVal parValue As String) As String
            Return Replace(parValue & "", ",", "")
        End Function

    End Module

    Public Module ExtenBoolean

        ''' <summary>
        ''' "1" for a true value ("True", "1"), else "0".
        ''' </summary>
        <Extension()>
        Public Function ToMyBooleanToString(ByVal parValue As String) As String
            Return If(Trim(parValue & "").ToLower = "true" OrElse Trim(parValue & "") = "1", "1", "0")
        End Function

    End Module

End Namespace
