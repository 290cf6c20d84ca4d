' Stand-in for Telerik's RadMonthYearPicker and RadCalendar (Telerik.Web.UI): the picker is a
' month input (value yyyy-MM) posted under its UniqueID.
Imports System.Globalization

Public Class RadMonthYearPicker
    Inherits WebControl

    Public Property Skin As String = "Default"
    Public Property RegisterWithScriptManager As Boolean
    Public ReadOnly Property DateInput As New DatePickingInput

    Public Property SelectedDate As Date?
        Get
            Return CType(ViewState("d"), Date?)
        End Get
        Set(value As Date?)
            ViewState("d") = value
        End Set
    End Property

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Input
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "month")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        If SelectedDate.HasValue Then writer.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.Value.ToString("yyyy-MM", CultureInfo.InvariantCulture))
        If DateInput.MinDate.HasValue Then writer.AddAttribute("min", DateInput.MinDate.Value.ToString("yyyy-MM", CultureInfo.InvariantCulture))
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class

' Only MinDate has an effect: the month input has its own display and stays usable.
Public Class DatePickingInput
    Public Property DisplayDateFormat As String = ""
    Public Property MinDate As Date?
    Public Property Enabled As Boolean = True
End Class

Public Class RadCalendar
    Inherits WebControl

    Public Property SelectedDate As Date
End Class
