Namespace MyDateTools

    Public Class DateTool

        ''' <summary>
        ''' The month's first day as yyyy/MM/dd.
        ''' </summary>
        Public Shared Function GetMonthStarDate(ByVal parYear As Integer, ByVal parMonth As Integer) As String
            Return New Date(parYear, parMonth, 1).ToString("yyyy\/MM\/dd")
        End Function

        ''' <summary>
        ''' The month's last day as yyyy/MM/dd.
        ''' </summary>
        Public Shared Function GetMonthLastDate(ByVal parYear As Integer, ByVal parMonth As Integer) As String
            Return New Date(parYear, parMonth, Date.DaysInMonth(parYear, parMonth)).ToString("yyyy\/MM\/dd")
        End Function

    End Class

End Namespace
