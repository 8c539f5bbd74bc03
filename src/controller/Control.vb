' Shared helper functions that keep no state: random lowercase strings, GUID text, a
' reversed-segment Base64 encoding and the next date that falls on a given weekday.
Imports System
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic
Imports System.Net.Mail
Imports System.Data
Imports System.Text
Imports System.Management

Namespace controller
    Public Class Control

        Public Shared Function getNewString(ByVal length As Integer) As String
            Dim rnd As Random = New Random(Environment.TickCount)
            Dim builder As StringBuilder = New StringBuilder()

            Dim index As Integer
            Dim letterCode As Integer
            For index = 0 To length - 1 Step 1
                Dim alphabetLength As Integer = 26
                ' Next(1, 27) returns 1 to 26, so the offset is 0 to 25 and 97 plus it gives a to
                ' z. A draw of 3 gives offset 2 and code 99, "c". A length of zero or less skips
                ' the loop and returns an empty string.
                Dim letterOffset As Integer = rnd.Next(1, alphabetLength + 1) - 1
                letterCode = 97 + letterOffset
                builder.Append(ChrW(letterCode))
            Next

            Return builder.ToString()
        End Function

        Public Shared Function getUnique() As String
            Return Guid.NewGuid.ToString()
        End Function

        Public Shared Function getHashedString(ByVal value As String) As String
            Dim bytes As Byte()
            ' Segments split on ~ are reversed and joined without a separator before UTF-16
            ' encoding, so "ab~c" becomes "cab" and then "YwBhAGIA".
            Dim strArray As String() = value.Split(New String() {"~"}, StringSplitOptions.None)
            Array.Reverse(strArray)
            bytes = Encoding.Unicode.GetBytes(String.Concat(strArray))

            Return Convert.ToBase64String(bytes)
        End Function

        Public Shared Function getNextDayOfWeek(ByVal [date] As DateTime, ByVal dayOfWeekIndex As Integer) As DateTime
            Dim week As Integer = [date].DayOfWeek
            Dim days As Integer = dayOfWeekIndex - week
            ' DayOfWeek runs from Sunday 0 to Saturday 6. A zero or negative gap gets 7 added, so
            ' the result is always 1 to 7 days later with the time of day kept. From a Wednesday,
            ' index 1 adds 5 days and index 3 adds 7.
            If days <= 0 Then
                days += 7
            End If
            Return [date].AddDays(days)
        End Function

    End Class

End Namespace
