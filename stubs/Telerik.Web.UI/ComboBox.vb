' Stand-in for Telerik's RadComboBox (Telerik.Web.UI): a plain select. Its items and selection live
' in view state; a changed selection raises SelectedIndexChanged (AutoPostBack posts at once).
Imports System.Collections.Specialized
Imports System.ComponentModel

Public Class RadComboBox
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Event SelectedIndexChanged As EventHandler(Of RadComboBoxSelectedIndexChangedEventArgs)

    Public ReadOnly Property Items As New RadComboBoxItemCollection
    Public Property DataSource As Object
    Public Property DataTextField As String = ""
    Public Property DataValueField As String = ""
    Public Property AutoPostBack As Boolean

    ' The selected item's index; the first item when none is marked, as the select shows it.
    Public Property SelectedIndex As Integer
        Get
            Dim i = Items.FindIndex(Function(x) x.Selected)
            Return If(i < 0 AndAlso Items.Count > 0, 0, i)
        End Get
        Set(value As Integer)
            For i = 0 To Items.Count - 1
                Items(i).Selected = (i = value)
            Next
        End Set
    End Property

    Public ReadOnly Property SelectedItem As RadComboBoxItem
        Get
            Return If(SelectedIndex < 0, Nothing, Items(SelectedIndex))
        End Get
    End Property

    Public Property SelectedValue As String
        Get
            Return If(SelectedItem Is Nothing, "", SelectedItem.Value)
        End Get
        Set(value As String)
            SelectedIndex = Items.FindIndex(Function(x) x.Value = value)
        End Set
    End Property

    ' DataBind replaces the items with one per DataSource row (DataTextField, DataValueField).
    Protected Overrides Sub OnDataBinding(e As EventArgs)
        MyBase.OnDataBinding(e)
        If DataSource Is Nothing Then Return
        Dim source = If(TypeOf DataSource Is IListSource, CType(DataSource, IListSource).GetList(), DataSource)
        Items.Clear()
        For Each row In CType(source, IEnumerable)
            Items.Add(New RadComboBoxItem(Field(row, DataTextField), Field(row, DataValueField)))
        Next
    End Sub

    Private Shared Function Field(row As Object, name As String) As String
        Return Convert.ToString(If(name = "", row, DataBinder.GetPropertyValue(row, name)))
    End Function

    Protected Overrides Function SaveViewState() As Object
        Return New Pair(MyBase.SaveViewState(), New Triplet(Items.Select(Function(x) x.Text).ToArray(), Items.Select(Function(x) x.Value).ToArray(), Items.FindIndex(Function(x) x.Selected)))
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim p = CType(savedState, Pair)
        MyBase.LoadViewState(p.First)
        Dim t = CType(p.Second, Triplet)
        Dim texts = CType(t.First, String()), values = CType(t.Second, String())
        Items.Clear()
        For i = 0 To texts.Length - 1
            Items.Add(New RadComboBoxItem(texts(i), values(i)))
        Next
        SelectedIndex = CInt(t.Third)
    End Sub

    Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Dim index = Items.FindIndex(Function(x) x.Value = postCollection(postDataKey))
        If index < 0 OrElse index = SelectedIndex Then Return False
        SelectedIndex = index
        Return True
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
    End Sub

    ' The page script reads a combo as Telerik's client object: $find(clientID).get_value().
    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        ' Telerik's client object for a combo has many methods, such as get_text and get_items,
        ' but the object that $find returns here has only get_value.
        ClientObjects.Register(Page)
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Select
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute("data-radcombobox", "1")
        If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
        MyBase.AddAttributesToRender(writer)
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim selected = SelectedIndex
        For i = 0 To Items.Count - 1
            writer.Write("<option value=""{0}""{1}>{2}</option>", HttpUtility.HtmlAttributeEncode(Items(i).Value), If(i = selected, " selected=""selected""", ""), HttpUtility.HtmlEncode(Items(i).Text))
        Next
    End Sub
End Class

''' <summary>
''' This stub's item holds only Text, Value and Selected, unlike Telerik's, which also has members
''' such as Enabled, ToolTip and Attributes.
''' </summary>
Public Class RadComboBoxItem
    Public Sub New()
        Me.New("", "")
    End Sub

    Public Sub New(text As String, value As String)
        Me.Text = If(text, "")
        Me.Value = If(value, "")
    End Sub

    Public Property Text As String
    Public Property Value As String
    Public Property Selected As Boolean
End Class

Public Class RadComboBoxItemCollection
    Inherits List(Of RadComboBoxItem)
End Class

''' <summary>
''' This stub's event arguments carry no data, unlike Telerik's, which give the new Text and Value
''' and the OldText and OldValue.
''' </summary>
Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class
