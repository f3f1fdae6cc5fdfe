Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>Edits a bar spec in a small window with one text box.</summary>
Public Class PropertyEditor
    Inherits UITypeEditor
    ''' <summary>
    ''' Modal style makes the property grid show a button beside the value, and that button calls
    ''' EditValue.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' The property's display name becomes the window title, or an empty title when the grid
        ' passes no context or descriptor; the third argument keeps the box to one line.
        Dim t = EditText(If(context?.PropertyDescriptor?.DisplayName, ""), CStr(value), False)
        ' EditText returns Nothing when the window is cancelled, so the old value is handed back
        ' and the grid leaves the property unchanged.
        Return If(t Is Nothing, value, t)
    End Function

    ''' <summary>The text as edited in a window with OK and Cancel; Nothing when cancelled.</summary>
    Friend Shared Function EditText(ByVal title As String, ByVal text As String, ByVal lines As Boolean) As String
        ' The form is 200 high for lines and 70 for one line, and the buttons sit 32 above the
        ' bottom of either height: y 168 or y 38.
        Using f As New Form With {.Text = title, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                  .ClientSize = New Size(300, If(lines, 200, 70)), .MinimizeBox = False, .MaximizeBox = False}
            ' The box ends at 158 (8 + 150) in line mode and at 28 (8 + 20) otherwise, so it
            ' always stays clear of the buttons.
            Dim box As New TextBox With {.Text = text, .Multiline = lines, .ScrollBars = If(lines, ScrollBars.Vertical, ScrollBars.None),
                                         .Location = New Point(8, 8), .Size = New Size(284, If(lines, 150, 20))}
            ' Setting DialogResult on each button lets a click close the modal form with that
            ' result, so no click handler is needed.
            Dim ok As New Button With {.Text = "确定", .DialogResult = DialogResult.OK, .Location = New Point(136, f.ClientSize.Height - 32)}
            Dim cancel As New Button With {.Text = "取消", .DialogResult = DialogResult.Cancel, .Location = New Point(216, f.ClientSize.Height - 32)}
            f.Controls.AddRange(New Control() {box, ok, cancel})
            ' Line mode sets no accept button, so Enter starts a new line in the box; in one-line
            ' mode Enter presses OK.
            f.AcceptButton = If(lines, Nothing, ok)
            f.CancelButton = cancel
            ' Any result other than OK gives Nothing: Cancel, Escape, or closing the window.
            ' Callers read Nothing as "keep the old value".
            If f.ShowDialog() <> DialogResult.OK Then Return Nothing
            ' The text is read after ShowDialog returns but before the Using block disposes the
            ' form and its box.
            Return box.Text
        End Using
    End Function
End Class

''' <summary>Edits a list of texts, one a line.</summary>
Public Class StringListEditor
    Inherits UITypeEditor
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' A value that is not a string array gives Nothing here and is shown as an empty box.
        Dim cur = TryCast(value, String())
        ' Joining with CRLF shows one element per line; for example, {"a", "b"} appears as two
        ' lines.
        Dim t = PropertyEditor.EditText(If(context?.PropertyDescriptor?.DisplayName, ""), If(cur Is Nothing, "", Join(cur, vbCrLf)), True)
        If t Is Nothing Then Return value
        ' CRLF is turned into LF first so that the split needs LF alone. Split never returns an
        ' empty array: an empty box gives {""}, and a trailing newline adds an empty last element.
        Return t.Replace(vbCrLf, vbLf).Split(vbLf)
    End Function
End Class

''' <summary>Picks a hook from the shapes FaBanJin_WanGou offers, in a drop-down list.</summary>
Public Class WanGou_Editor
    Inherits UITypeEditor
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' Without the editor service the drop-down cannot be hosted, so the value is returned as
        ' it was.
        Dim svc = TryCast(provider?.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If svc Is Nothing Then Return value
        Dim list As New ListBox With {.BorderStyle = BorderStyle.None}
        For Each s In New FaBanJin_WanGou().GetStandardValues(context)
            list.Items.Add(s)
        Next
        ' If the current value is not one of the items, nothing is selected.
        list.SelectedItem = value
        ' DropDownControl below blocks until CloseDropDown is called, so a click on an item ends
        ' the edit.
        AddHandler list.Click, Sub() svc.CloseDropDown()
        svc.DropDownControl(list)
        ' When nothing was selected, the old value is kept.
        Return If(list.SelectedItem, value)
    End Function
End Class

''' <summary>Stock lengths offered for a bar: 6, 9 and 12 m; any other whole number may be typed.</summary>
Public Class Converter_YuanCai
    Inherits Int32Converter
    ''' <summary>
    ''' The base GetStandardValuesExclusive is not overridden and stays False, so the grid offers
    ''' these values in a list while Int32Converter still parses any other typed integer.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
        ' The values are in millimetres, so 6000 is the 6 m of the summary.
        Return New StandardValuesCollection(New Integer() {6000, 9000, 12000})
    End Function
End Class
