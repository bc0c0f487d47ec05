Imports System.Globalization

''' <summary>
''' Finds a culture and exact pattern that a date or time string matches; when nothing matches,
''' Valid stays False and the other results keep their defaults.
''' </summary>
Public Class ValidDateTime

    Public Property DateTime As Date

    Public Property Format As String

    Public Property Culture As CultureInfo

    Public Property TimeOnly As Boolean

    Public Property Valid As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The Boolean result is discarded, so callers read Valid; if a given culture fails, Culture
    ''' keeps the given value.
    ''' </summary>
    Sub New(s As String, Optional culture As CultureInfo = Nothing)
        Me.Culture = culture
        IsValidDateTime(s, culture)
    End Sub

    Private Function IsValidDateTime(s As String, Optional culture As CultureInfo = Nothing) As Boolean

        Try
            Dim date1 As Date
            Dim dateSep As String
            Dim timeSep As String

            If culture IsNot Nothing Then
                ' Only the supplied culture's patterns are tried, in the order
                ' GetAllDateTimePatterns returns them, and the first exact match decides Format.
                For Each datePattern As String In culture.DateTimeFormat.GetAllDateTimePatterns.ToArray

                    If Date.TryParseExact(s, datePattern, culture, Globalization.DateTimeStyles.None, date1) Then
                        dateSep = culture.DateTimeFormat.DateSeparator
                        timeSep = culture.DateTimeFormat.TimeSeparator

                        Valid = True
                        Format = datePattern
                        ' DateTime is taken from date1, the value of the exact match.
                        DateTime = date1

                        ' True only when the string holds the time separator but not the date
                        ' separator, e.g. "14:30" with ":" and "/" separators is time-only, while
                        ' a string also containing "/" is not.
                        TimeOnly = s.Contains(timeSep) AndAlso Not s.Contains(dateSep)

                        Return True
                    End If
                Next


            Else
                ' Without a culture, every culture and each of its patterns is tried in
                ' enumeration order and the first match also sets Culture, so an ambiguous string
                ' goes to whichever culture comes first.
                For Each cinfo As CultureInfo In CultureInfo.GetCultures(CultureTypes.AllCultures)
                    For Each datePattern As String In cinfo.DateTimeFormat.GetAllDateTimePatterns

                        If Date.TryParseExact(s, datePattern, cinfo, Globalization.DateTimeStyles.None, date1) Then
                            dateSep = cinfo.DateTimeFormat.DateSeparator
                            timeSep = cinfo.DateTimeFormat.TimeSeparator

                            Valid = True
                            Format = datePattern
                            Culture = cinfo
                            DateTime = date1

                            TimeOnly = s.Contains(timeSep) AndAlso Not s.Contains(dateSep)

                            Return True
                        End If
                    Next

                Next
            End If

        Catch ex As Exception
            ' The exception goes to WriteErrorMessage and the method then returns False.
            ex.WriteErrorMessage(False, "IsValidDateTime", Windows.Forms.MessageBoxIcon.Error)
        End Try


        Return False

    End Function

End Class
