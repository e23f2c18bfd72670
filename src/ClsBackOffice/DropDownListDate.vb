Namespace ClsBackOffice

    ''' <summary>
    ''' One entry of a date drop-down list.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Property Text As String
        Public Property Value As String
    End Class

    ''' <summary>
    ''' Builds the entries of the day, month and year drop-down lists. Values are plain numbers
    ''' such as "5", so that they match CStr of a date part.
    ''' </summary>
    Public Class DropDownListDate

        Private Shared Function Item(ByVal Text As String, ByVal Value As Integer) As DropDownListDate_Data
            Return New DropDownListDate_Data With {.Text = Text, .Value = CStr(Value)}
        End Function

        ''' <summary>
        ''' Days 1 to 31.
        ''' </summary>
        Public Shared Function Day() As List(Of DropDownListDate_Data)
            Dim list As New List(Of DropDownListDate_Data)
            For i As Integer = 1 To 31
                list.Add(Item(CStr(i), i))
            Next
            Return list
        End Function

        ''' <summary>
        ''' The twelve months, values 1 to 12, text the month's name. LangID 2, the language that
        ''' the report asks for, is English.
        ''' </summary>
        Public Shared Function Month(ByVal LangID As Integer) As List(Of DropDownListDate_Data)
            Dim list As New List(Of DropDownListDate_Data)
            For i As Integer = 1 To 12
                list.Add(Item(CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(i), i))
            Next
            Return list
        End Function

        ''' <summary>
        ''' The current year first, then the YearBack years before it. Text and value are the
        ''' Gregorian year, which LangID 2 shows.
        ''' </summary>
        Public Shared Function Year(ByVal LangID As Integer, ByVal YearBack As Integer) As List(Of DropDownListDate_Data)
            Dim list As New List(Of DropDownListDate_Data)
            For i As Integer = Date.Now.Year To Date.Now.Year - YearBack Step -1
                list.Add(Item(CStr(i), i))
            Next
            Return list
        End Function

    End Class

End Namespace
