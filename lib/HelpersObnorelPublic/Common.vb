Namespace HelpersObnorelPublic
    ''' <summary>General helpers: GUIDs, lists, dates in SQL form, strings.</summary>
    Public Class Common
        Private Shared ReadOnly pRandom As New Random()

        Public Shared Function NewGUID(length As Integer) As String
            Return Guid.NewGuid().ToString("N").Substring(0, Math.Min(length, 32))
        End Function

        ''' <summary>A GUID in the registry form, {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}.</summary>
        Public Shared Function NewGUID_Registry() As String
            Return Guid.NewGuid().ToString("B").ToUpper()
        End Function

        ''' <summary>Joins the items, each between prefix and suffix, with the separator.</summary>
        Public Shared Function ArrayToString(list As IEnumerable, separator As String, Optional prefix As String = "", Optional suffix As String = "") As String
            Dim parts As New List(Of String)
            If list IsNot Nothing Then
                For Each item As Object In list
                    parts.Add(prefix & CStr(item) & suffix)
                Next
            End If
            Return String.Join(separator, parts)
        End Function

        Public Shared Function StringToArrayList(text As String, separator As String, itemType As Type) As ArrayList
            Dim list As New ArrayList
            For Each item As String In If(text, "").Split(New String() {separator}, StringSplitOptions.RemoveEmptyEntries)
                list.Add(Convert.ChangeType(item, itemType))
            Next
            Return list
        End Function

        Public Shared Function StringsEqual(a As String, b As String) As Boolean
            Return String.Equals(a, b, StringComparison.InvariantCultureIgnoreCase)
        End Function

        Public Shared Function MySqlDate(d As Date, Optional withTime As Boolean = True) As String
            Return d.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function OleDbDate(d As Date, Optional withTime As Boolean = True) As String
            Return d.ToString(If(withTime, "MM\/dd\/yyyy HH:mm:ss", "MM\/dd\/yyyy"), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Shared Function SQLiteDate(d As Date) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The value, or the type's default when it is Nothing or DBNull.</summary>
        Public Shared Function NotNullValue(value As Object, valueType As Type) As Object
            If value Is Nothing OrElse IsDBNull(value) Then
                If valueType Is GetType(String) Then Return ""
                If valueType Is GetType(Date) Then Return #12/31/1899#
                Return Activator.CreateInstance(valueType)
            End If
            Return Convert.ChangeType(value, valueType)
        End Function

        ''' <summary>A random whole number from min to max, both included.</summary>
        Public Shared Function GetRandomNumber(min As Integer, max As Integer) As Integer
            SyncLock pRandom
                Return pRandom.Next(min, max + 1)
            End SyncLock
        End Function

        Public Shared Function GetRandomString(length As Integer, type As Enums.RamdomType) As String
            Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
            Dim sb As New Text.StringBuilder
            For i As Integer = 1 To length
                sb.Append(chars(GetRandomNumber(0, chars.Length - 1)))
            Next
            Return sb.ToString
        End Function

        Public Shared Function FormatDate(d As Date, withTime As Boolean) As String
            Return d.ToString(If(withTime, "dd.MM.yyyy HH:mm", "dd.MM.yyyy"), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A size in bytes as text in B, KB, MB or GB; withDecimals gives two decimals above bytes.</summary>
        Public Shared Function GetFileSize(size As Double, withDecimals As Boolean) As String
            Dim units As String() = {"B", "KB", "MB", "GB"}
            Dim i As Integer = 0
            Do While size >= 1024 AndAlso i < units.Length - 1
                size /= 1024
                i += 1
            Loop
            Return size.ToString(If(withDecimals AndAlso i > 0, "0.00", "0"), Globalization.CultureInfo.InvariantCulture) & " " & units(i)
        End Function

        ''' <summary>The number in the text, with "." or "," as decimal separator; 0 when there is none.</summary>
        Public Shared Function StringToDouble(text As String) As Double
            Dim value As Double
            Double.TryParse(If(text, "").Trim.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value)
            Return value
        End Function

        ''' <summary>Whether text contains part, ignoring case.</summary>
        Public Shared Function StringsContains(text As String, part As String) As Boolean
            Return If(text, "").IndexOf(part, StringComparison.InvariantCultureIgnoreCase) >= 0
        End Function

        ''' <summary>
        ''' This machine's CPU ids. From /proc/cpuinfo: its Serial line where there is one, else one id
        ''' per physical CPU of its physical id, vendor, family, model and stepping (on ARM: implementer,
        ''' architecture, variant, part and revision). Elsewhere: PROCESSOR_IDENTIFIER.
        ''' </summary>
        Public Shared Function GetCPUID() As String()
            If Not IO.File.Exists("/proc/cpuinfo") Then Return {Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER")}
            Dim keys As String() = {"physical id", "vendor_id", "cpu family", "model", "stepping",
                                    "CPU implementer", "CPU architecture", "CPU variant", "CPU part", "CPU revision"}
            Dim ids As New List(Of String)
            For Each block As String In IO.File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim values As New List(Of String)
                For Each line As String In block.Split(CChar(vbLf))
                    Dim i As Integer = line.IndexOf(":"c)
                    If i < 0 Then Continue For
                    Dim key As String = line.Substring(0, i).Trim
                    If key = "Serial" Then Return {line.Substring(i + 1).Trim}
                    If keys.Contains(key) Then values.Add(line.Substring(i + 1).Trim)
                Next
                Dim id As String = String.Join("-", values)
                If id <> "" AndAlso Not ids.Contains(id) Then ids.Add(id)
            Next
            Return ids.ToArray
        End Function
    End Class
End Namespace
