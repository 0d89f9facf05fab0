Namespace cwPropertiesCtl
    ''' <summary>
    ''' Base of the property panels: a two-column grid of caption/TextBox rows. Fields are read-only
    ''' unless made editable; a user edit of a field raises FieldChanged, loading values does not.
    ''' </summary>
    Public MustInherit Class ctlFields
        Inherits UserControl

        Public Event FieldChanged()

        Private ReadOnly tblFields As New TableLayoutPanel
        Private ReadOnly txtFields As New Dictionary(Of String, TextBox)
        Private ReadOnly lblFields As New Dictionary(Of String, Label)
        Private bLoading As Boolean

        ''' <summary>One row per caption, in order. The TextBox is named "txt" + caption without spaces.</summary>
        Protected Sub New(ByVal ParamArray captions() As String)
            tblFields.Dock = DockStyle.Fill
            tblFields.AutoScroll = True
            tblFields.ColumnCount = 2
            tblFields.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            tblFields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            For Each caption As String In captions
                Dim lbl As New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left}
                Dim txt As New TextBox With {.Name = "txt" & caption.Replace(" ", ""), .ReadOnly = True, .Dock = DockStyle.Fill}
                AddHandler txt.TextChanged, AddressOf Field_TextChanged
                tblFields.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                tblFields.Controls.Add(lbl, 0, txtFields.Count)
                tblFields.Controls.Add(txt, 1, txtFields.Count)
                txtFields.Add(caption, txt)
                lblFields.Add(caption, lbl)
            Next
            tblFields.RowCount = txtFields.Count + 1
            Controls.Add(tblFields)
        End Sub

        Private Sub Field_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not bLoading Then RaiseEvent FieldChanged()
        End Sub

        ''' <summary>Shows one value per field in the order of the captions; missing values clear the field.</summary>
        Protected Sub ShowValues(ByVal ParamArray values() As Object)
            bLoading = True
            Try
                Dim i As Integer = 0
                For Each txt As TextBox In txtFields.Values
                    txt.Text = If(values IsNot Nothing AndAlso i < values.Length, FormatValue(values(i)), "")
                    i += 1
                Next
            Finally
                bLoading = False
            End Try
        End Sub

        Protected Function FieldText(ByVal caption As String) As String
            Return txtFields(caption).Text
        End Function

        Protected Sub SetEditable(ByVal editable As Boolean, ByVal ParamArray captions() As String)
            For Each caption As String In captions
                txtFields(caption).ReadOnly = Not editable
            Next
        End Sub

        Protected Sub SetFieldsVisible(ByVal visible As Boolean, ByVal ParamArray captions() As String)
            For Each caption As String In captions
                txtFields(caption).Visible = visible
                lblFields(caption).Visible = visible
            Next
        End Sub

        ''' <summary>Numbers rounded to 4 decimals, Booleans as Yes/No, Nothing as empty.</summary>
        Friend Shared Function FormatValue(ByVal value As Object) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is Double OrElse TypeOf value Is Single Then Return Math.Round(CDbl(value), 4).ToString()
            If TypeOf value Is Boolean Then Return If(CBool(value), "Yes", "No")
            Return value.ToString()
        End Function

        Friend Shared Function SideText(ByVal onTop As Boolean) As String
            Return cwLanguage.clsLanguage.langStr(If(onTop, 409, 412))
        End Function
    End Class
End Namespace
