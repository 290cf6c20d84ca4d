Namespace HelpersObnorelPublic
    ''' <summary>
    ''' The editor's texts, from Resources.restext (embedded as HelpersObnorelPublic.Resources.resources).
    ''' A page's text n has the key "page_n", a control's text the key "page_controlID"; a sub key, where
    ''' given, goes between them ("page_sub_n"). A key that is missing shows as itself.
    ''' </summary>
    Public Class Resources
        Private Shared ReadOnly pManager As New System.Resources.ResourceManager("HelpersObnorelPublic.Resources", GetType(Resources).Assembly)

        ''' <summary>Only English texts exist, so every language gets them.</summary>
        Public Shared Function GetResourceManager(language As Enums.Language) As System.Resources.ResourceManager
            Return pManager
        End Function

        ''' <summary>Text number n of the page, HTML-encoded when htmlEncode is set.</summary>
        Public Shared Function GetString(rm As System.Resources.ResourceManager, pageKey As String, subKey As String, n As Integer, htmlEncode As Boolean) As String
            Return Lookup(rm, pageKey, subKey, CStr(n), htmlEncode)
        End Function

        ''' <summary>
        ''' Puts the control's text on it: an image or image button gets it as alternate text and tool
        ''' tip, a label or button as its text. Returns the text.
        ''' </summary>
        Public Shared Function GetControlString(rm As System.Resources.ResourceManager, pageKey As String, subKey As String, htmlEncode As Boolean, control As UI.Control) As String
            Dim text As String = Lookup(rm, pageKey, subKey, control.ID, htmlEncode)
            If TypeOf control Is UI.WebControls.Image Then
                CType(control, UI.WebControls.Image).AlternateText = text
                CType(control, UI.WebControls.Image).ToolTip = text
            ElseIf TypeOf control Is UI.ITextControl Then
                CType(control, UI.ITextControl).Text = text
            ElseIf TypeOf control Is UI.WebControls.IButtonControl Then
                CType(control, UI.WebControls.IButtonControl).Text = text
            End If
            Return text
        End Function

        ''' <summary>The standard texts of a grid; itemName (e.g. "scheme") goes into each.</summary>
        Public Shared Sub SetGridStrings(rm As System.Resources.ResourceManager, itemName As String,
                                         ByRef addNew As String, ByRef edit As String, ByRef duplicate As String, ByRef askDuplicate As String,
                                         ByRef delete As String, ByRef askDelete As String, ByRef restore As String, ByRef remove As String,
                                         ByRef askRemove As String, ByRef setActivated As String, ByRef setDeactivated As String,
                                         ByRef dataSaved As String, ByRef noRecords As String)
            addNew = GridString(rm, "addNew", itemName)
            edit = GridString(rm, "edit", itemName)
            duplicate = GridString(rm, "duplicate", itemName)
            askDuplicate = GridString(rm, "askDuplicate", itemName)
            delete = GridString(rm, "delete", itemName)
            askDelete = GridString(rm, "askDelete", itemName)
            restore = GridString(rm, "restore", itemName)
            remove = GridString(rm, "remove", itemName)
            askRemove = GridString(rm, "askRemove", itemName)
            setActivated = GridString(rm, "setActivated", itemName)
            setDeactivated = GridString(rm, "setDeactivated", itemName)
            dataSaved = GridString(rm, "dataSaved", itemName)
            noRecords = GridString(rm, "noRecords", itemName)
        End Sub

        Private Shared Function GridString(rm As System.Resources.ResourceManager, name As String, itemName As String) As String
            Return String.Format(Lookup(rm, "grid", "", name, False), itemName)
        End Function

        Private Shared Function Lookup(rm As System.Resources.ResourceManager, pageKey As String, subKey As String, name As String, htmlEncode As Boolean) As String
            Dim key As String = pageKey & If(String.IsNullOrEmpty(subKey), "", "_" & subKey) & "_" & name
            Dim text As String = If(rm.GetString(key), key)
            Return If(htmlEncode, HttpUtility.HtmlEncode(text), text)
        End Function
    End Class
End Namespace
