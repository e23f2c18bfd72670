Namespace DbUtilsModule

    Public Class DbUtils

        ''' <summary>
        ''' Writes a date as a quoted SQL literal, such as '2026-12-15', in the Gregorian calendar
        ''' whatever the current culture, since the result is pasted into SQL text as it is.
        ''' </summary>
        Public Shared Function FormatDate(ByVal dtDate As Date) As String
            Return "'" & dtDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

    End Class

End Namespace
